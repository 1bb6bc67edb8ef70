using System;

namespace PCconfigToolApp
{
    /// <summary>
    /// Sunrise and sunset from the latitude and a pair of known times at the same place.
    /// </summary>
    public static class AstroTimeManagement
    {
        /// <summary>
        /// The sun's altitude at sunrise and sunset in degrees (refraction and the sun's radius).
        /// </summary>
        private const double HorizonAltitude = -0.833;

        /// <summary>
        /// On entry sunrise and sunset hold known times of one day at this place; they return the
        /// times for date. The known times give the clock time of solar noon, which moves with the
        /// equation of time; the latitude and the sun's declination give the length of the day.
        /// </summary>
        public static void getSunriseSunset(double latitude, DateTime date, ref DateTime sunrise, ref DateTime sunset)
        {
            double knownDeclination, knownEquationMinutes, declination, equationMinutes;
            SolarPosition(sunrise, out knownDeclination, out knownEquationMinutes);
            SolarPosition(date, out declination, out equationMinutes);

            double noonMinutes = (sunrise.TimeOfDay.TotalMinutes + sunset.TimeOfDay.TotalMinutes) / 2
                                 - (equationMinutes - knownEquationMinutes);

            // Hour angle of the sun at the horizon; beyond +-1 the sun stays up (or down) all day.
            double lat = latitude * Math.PI / 180;
            double cosHourAngle = (Math.Sin(HorizonAltitude * Math.PI / 180) - Math.Sin(lat) * Math.Sin(declination))
                                  / (Math.Cos(lat) * Math.Cos(declination));
            double halfDayMinutes = Math.Acos(Math.Max(-1, Math.Min(1, cosHourAngle))) * 180 / Math.PI * 4;

            sunrise = date.Date.AddMinutes(Math.Max(0, noonMinutes - halfDayMinutes));
            sunset = date.Date.AddMinutes(Math.Min(24 * 60 - 1, noonMinutes + halfDayMinutes));
        }

        /// <summary>
        /// The sun's declination (radians) and the equation of time (minutes) at noon of day.
        /// </summary>
        private static void SolarPosition(DateTime day, out double declination, out double equationMinutes)
        {
            double g = 2 * Math.PI / 365 * (day.DayOfYear - 1);
            declination = 0.006918 - 0.399912 * Math.Cos(g) + 0.070257 * Math.Sin(g) - 0.006758 * Math.Cos(2 * g)
                          + 0.000907 * Math.Sin(2 * g) - 0.002697 * Math.Cos(3 * g) + 0.00148 * Math.Sin(3 * g);
            equationMinutes = 229.18 * (0.000075 + 0.001868 * Math.Cos(g) - 0.032077 * Math.Sin(g)
                                        - 0.014615 * Math.Cos(2 * g) - 0.040849 * Math.Sin(2 * g));
        }
    }
}
