/*
 * Reads time-zone rows from the TimeZoneDstData table through DBMgr, holds one row as plain
 * properties, writes back its daylight-saving rules, and decides whether daylight time is in
 * effect at a given moment. GetAllTimeZones and GetTimeZone map each column into a new instance by
 * direct cast. Save writes back only the flag and the month, week, weekday and hour of the two
 * transitions. isDaylightSavingsTimeActive turns both transition rules into instants in the year
 * of the checked time. It calls FindDay to resolve each "n-th weekday of a month" rule into a day
 * number.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Represents the TimeZone entity
    /// </summary>
    public class TimeZone
    {
        private byte _timezoneid;
        private string _displayname;
        private string _standardname;
        private string _daylightname;
        private bool _isdstused;
        private short _bias;
        /// <summary>
        /// The Dst* fields describe the transition into daylight time and the Standard* fields the
        /// transition back, as isDaylightSavingsTimeActive uses them. Week is an occurrence from 1
        /// to 5, where 5 resolves to the last such weekday. Day of week is the numeric
        /// System.DayOfWeek value, so 0 is Sunday.
        /// </summary>
        private byte _dstmonth;
        private byte _dstweek;
        private byte _dstdayofweek;
        private byte _dsthour;
        private byte _dstminute;
        private byte _dstsecond;
        private short _dstbias;
        private byte _standardmonth;
        private byte _standardweek;
        private byte _standarddayofweek;
        private byte _standardhour;
        private byte _standardminute;
        private byte _standardsecond;

        public byte TimeZoneId
        {
            get { return _timezoneid; }
            set { _timezoneid = value; }
        }

        public string DisplayName
        {
            get { return _displayname; }
            set { _displayname = value; }
        }

        public string StandardName
        {
            get { return _standardname; }
            set { _standardname = value; }
        }

        public string DaylightName
        {
            get { return _daylightname; }
            set { _daylightname = value;}
        }

        public bool IsDSTUsed
        {
            get { return _isdstused; }
            set { _isdstused = value;}
        }

        public short Bias
        {
            get { return _bias; }
            set { _bias = value; }
        }

        public byte DstMonth
        {
            get { return _dstmonth; }
            set { _dstmonth = value; }
        }

        public byte DstWeek
        {
            get { return _dstweek; }
            set { _dstweek = value; }
        }

        public byte DstDayofWeek
        {
            get { return _dstdayofweek; }
            set { _dstdayofweek = value; }
        }

        public byte DstHour
        {
            get { return _dsthour; }
            set { _dsthour = value; }
        }
        public byte DstMinute
        {
            get { return _dstminute; }
            set { _dstminute = value; }
        }
        public byte DstSecond
        {
            get { return _dstsecond; }
            set { _dstsecond = value; }
        }

        public short DstBias
        {
            get { return _dstbias; }
            set { _dstbias = value; }
        }

        public byte StandardMonth
        {
            get { return _standardmonth; }
            set { _standardmonth = value; }
        }

        public byte StandardWeek
        {
            get { return _standardweek; }
            set { _standardweek = value; }
        }

        public byte StandardDayofWeek
        {
            get { return _standarddayofweek; }
            set { _standarddayofweek = value; }
        }

        public byte StandardHour
        {
            get { return _standardhour; }
            set { _standardhour = value; }
        }
        public byte StandardMinute
        {
            get { return _standardminute; }
            set { _standardminute = value; }
        }
        public byte StandardSecond
        {
            get { return _standardsecond; }
            set { _standardsecond = value; }
        }

        /// <summary>
        /// Gets all TimeZones
        /// </summary>
        /// <returns></returns>
        public static List<TimeZone> GetAllTimeZones()
        {
            List<TimeZone> timeZoneList = new List<TimeZone>();

            // Columns are read by name below, so their order in the SELECT does not matter. ORDER
            // BY returns the list sorted by TimeZoneId.
            string query = "SELECT TimeZoneId, DisplayName, StandardName, DaylightName,  \r\n" +
                                  "IsDSTUsed, Bias, DstMonth, DstWeek, DstBias, StandardMonth, \r\n" +
                                  "StandardWeek, StandardHour,\r\n" +
                                  "DstDayofWeek, DstHour, DstMinute, DstSecond, \r\n" +
                                  "StandardDayofWeek, StandardHour, StandardMinute, StandardSecond\r\n" +
                             "FROM TimeZoneDstData\r\n" +
                             "ORDER BY TimeZoneId";

            // The query has no placeholders, so an empty parameter list is passed. The using block
            // disposes the reader even if a cast below throws.
            using (SqlCeDataReader reader = DBMgr.GetSystemQueryReader(query, new List<SqlCeParameter>()))
            {
                while (reader.Read())
                {
                    // Each cast unboxes the column value. It throws InvalidCastException if a
                    // column is NULL or stored as a different type than the cast, for example an
                    // int column read as byte.
                    timeZoneList.Add(new TimeZone()
                    {
                        TimeZoneId = (byte)reader["TimeZoneId"],
                        DisplayName = (string)reader["DisplayName"],
                        StandardName = (string)reader["StandardName"],
                        DaylightName = (string)reader["DaylightName"],
                        IsDSTUsed = (bool)reader["IsDSTUsed"],
                        Bias = (short)reader["Bias"],
                        DstBias = (short)reader["DstBias"],
                        DstMonth = (byte)reader["DstMonth"],
                        DstWeek = (byte)reader["DstWeek"],
                        DstDayofWeek = (byte)reader["DstDayofWeek"],
                        DstHour = (byte)reader["DstHour"],
                        DstMinute = (byte)reader["DstMinute"],
                        DstSecond = (byte)reader["DstSecond"],
                        StandardMonth = (byte)reader["StandardMonth"],
                        StandardWeek = (byte)reader["StandardWeek"],
                        StandardDayofWeek = (byte)reader["StandardDayofWeek"],
                        StandardHour = (byte)reader["StandardHour"],
                        StandardMinute = (byte)reader["StandardMinute"],
                        StandardSecond = (byte)reader["StandardSecond"]
                    });
                }
                reader.Close();
            }
            return timeZoneList;
        }

        /// <summary>
        /// Gets a specific TimeZone
        /// </summary>
        /// <param name="standardName"></param>
        /// <returns></returns>
        public static TimeZone GetTimeZone(string standardName)
        {
            // Stays null when no row has the given StandardName, so callers must check for null.
            TimeZone timeZone = null;

            string query = "SELECT TimeZoneId, DisplayName, StandardName, DaylightName,  \r\n" +
                                       "IsDSTUsed, Bias, DstMonth, DstWeek, DstBias, StandardMonth, \r\n" +
                                       "StandardWeek, StandardHour,\r\n" +
                                       "DstDayofWeek, DstHour, DstMinute, DstSecond, \r\n" +
                                       "StandardDayofWeek, StandardHour, StandardMinute, StandardSecond\r\n" +
                                 "FROM  TimeZoneDstData\r\n" +
                                "WHERE  StandardName = @standardName";

            // The name is trimmed so surrounding whitespace in the caller's text does not prevent
            // a match. A null standardName throws NullReferenceException here, before any query
            // runs.
            List<SqlCeParameter> parameters = new List<SqlCeParameter>()
            {
                new SqlCeParameter("standardName", (object)standardName.Trim())
            };

            using (SqlCeDataReader reader = DBMgr.GetSystemQueryReader(query, parameters))
            {
                // Only the first row is read. The query has no ORDER BY, so if several rows share
                // a StandardName, which one is returned is not fixed.
                if (reader.Read())
                {
                    timeZone = new TimeZone()
                    {
                        TimeZoneId = (byte)reader["TimeZoneId"],
                        DisplayName = (string)reader["DisplayName"],
                        StandardName = (string)reader["StandardName"],
                        DaylightName = (string)reader["DaylightName"],
                        IsDSTUsed = (bool)reader["IsDSTUsed"],
                        Bias = (short)reader["Bias"],
                        DstBias = (short)reader["DstBias"],
                        DstMonth = (byte)reader["DstMonth"],
                        DstWeek = (byte)reader["DstWeek"],
                        DstDayofWeek = (byte)reader["DstDayofWeek"],
                        DstHour = (byte)reader["DstHour"],
                        DstMinute = (byte)reader["DstMinute"],
                        DstSecond = (byte)reader["DstSecond"],
                        StandardMonth = (byte)reader["StandardMonth"],
                        StandardWeek = (byte)reader["StandardWeek"],
                        StandardDayofWeek = (byte)reader["StandardDayofWeek"],
                        StandardHour = (byte)reader["StandardHour"],
                        StandardMinute = (byte)reader["StandardMinute"],
                        StandardSecond = (byte)reader["StandardSecond"]
                    };
                }
                reader.Close();
            }
            return timeZone;
        }

        /// <summary>
        /// Saves the TimeZone.
        /// </summary>
        public void Save()
        {
            // Only the DST flag and the month, week, weekday and hour of both transitions are
            // written. Names, biases, minutes and seconds stay as stored. If no row has this
            // TimeZoneId, the UPDATE changes nothing.
            string query = "UPDATE TimeZoneDstData\r\n" +
                              "SET IsDSTUsed = @isDSTUsed,\r\n" +
                                  "DstMonth = @dstMonth,\r\n" +
                                  "DstWeek = @dstWeek,\r\n" +
                                  "DstDayofWeek = @dstDayofWeek,\r\n" +
                                  "DstHour = @dstHour,\r\n" +
                                  "StandardMonth = @standardMonth,\r\n" + 
                                  "StandardWeek = @standardWeek,\r\n" + 
                                  "StandardDayofWeek = @standardDayofWeek,\r\n" + 
                                  "StandardHour = @standardHour\r\n" +
                            "WHERE TimeZoneId = @timeZoneId";
                            

            // paramNames and paramValues line up index by index, ten entries each. Adding or
            // removing a column means changing both lists at the same position.
            List<string> paramNames = new List<string>() { "@isDSTUsed", "@dstMonth", "@dstWeek", "@dstDayofWeek", "@dstHour",
                                                           "@standardMonth", "@standardWeek", "@standardDayofWeek", "@standardHour",
                                                           "@timeZoneId" };

            List<object> paramValues = new List<object>() { IsDSTUsed, DstMonth, DstWeek, DstDayofWeek, DstHour,
                                                            StandardMonth, StandardWeek, StandardDayofWeek, StandardHour, TimeZoneId}; 
                                                           
            DBMgr.ExecSystemDBNonQuery(query, paramNames, paramValues);
        }

        /// <summary>
        /// Determines if Daylight Saving Time is active
        /// </summary>
        /// <param name="time">The time being checked (typically utcTime)</param>
        /// <returns></returns>
        public bool isDaylightSavingsTimeActive(DateTime time)
        {
            // False is also the result whenever IsDSTUsed is false, without any date arithmetic.
            bool active = false;

            if (IsDSTUsed)
            {
                // Here daylight time spans the year boundary. For example, with DstMonth 10 and
                // StandardMonth 4, time is active before the April transition or after the October
                // one. Both comparisons are strict, so the exact transition instants count as
                // standard time. Minute and second fields are ignored, and every transition falls
                // on a whole hour.
                if (DstMonth > StandardMonth) // Seems to be the reverse of what you'd expect and occurs in the southern hemisphere
                {
                    int day = FindDay(time.Year, StandardMonth, (DayOfWeek)StandardDayofWeek, StandardWeek);
                    DateTime changeFromStandardTime = new DateTime(time.Year, StandardMonth, day, StandardHour, 0, 0);

                    day = FindDay(time.Year, DstMonth, (DayOfWeek)DstDayofWeek, DstWeek);
                    DateTime changeToStandardTime = new DateTime(time.Year, DstMonth, day, DstHour, 0, 0);

                    if (changeFromStandardTime < changeToStandardTime)
                    {
                        if ((time < changeFromStandardTime) || (time > changeToStandardTime))
                        {
                            active = true;
                        }
                    }
                }
                else
                {
                    // This branch also handles equal months, where the computed dates decide the
                    // order. Daylight time is active from the Dst instant through the Standard
                    // instant, both ends inclusive. If the Dst instant is not earlier than the
                    // Standard one, the result stays false. Both instants are plain DateTime
                    // values compared by ticks, so the caller must pass time in the same reference
                    // as the stored hours.
                    int day = FindDay(time.Year, DstMonth, (DayOfWeek)DstDayofWeek, DstWeek);
                    DateTime changeToStandardTime = new DateTime(time.Year, DstMonth, day, DstHour, 0, 0);

                    day = FindDay(time.Year, StandardMonth, (DayOfWeek)StandardDayofWeek, StandardWeek);
                    DateTime changeFromStandardTime = new DateTime(time.Year, StandardMonth, day, StandardHour, 0, 0);

                    if (changeToStandardTime < changeFromStandardTime)
                    {
                        if ((time >= changeToStandardTime) && (time <= changeFromStandardTime))
                        {
                            active = true;
                        }
                    }
                }
            }

            return active;
        }

        /// <summary>
        /// This method takes a year, month, day of the week, and 
        /// occurence(ie. second Sunday, third Thursday, etc), and finds 
        /// that day.
        /// </summary>
        /// <param name="Year"></param>
        /// <param name="Month"></param>
        /// <param name="Day"></param>
        /// <param name="Occurence"></param>
        /// <returns></returns>
        public static int FindDay(int Year, byte Month, DayOfWeek Day, byte Occurence)
        {
            // An occurrence outside 1..5 is logged and then raised as a general Exception. A Month
            // outside 1..12 or a bad Year instead makes the DateTime constructor throw.
            if (Occurence == 0 || Occurence > 5)
            {
                Logger.LogMessage("Invalid TimeZone.FindDay occurence parameter:");
                Logger.LogMessage("Year " + Year + " Month " + Month + " DayofWeek " + Day + " Occurence " + Occurence);
                throw new Exception("Invalid Daylight Savings Parameters");
            }
            DateTime firstDay = new DateTime(Year, Month, 1);
            // Subtracting the enum values gives an int from -6 to 6, and adding 7 to a negative
            // value maps it to 0..6. This is how many days after the 1st the first wanted weekday
            // falls. Example: the 1st is a Friday (5) and Sunday (0) is wanted, so diff = -5 + 7 =
            // 2 and the first Sunday is day 3.
            int diff = Day - firstDay.DayOfWeek;
            if (diff < 0)
            {
                diff += 7;
            }
            int day = diff + 1;
            // Continuing the example, occurrence 2 gives 3 + 7 = 10. Occurrence 5 gives 3 + 28 =
            // 31, which stays 31 in a 31-day month but drops to 24 in a 30-day month, so 5 always
            // yields the last such weekday.
            day += 7 * (Occurence - 1);
            if (day > DateTime.DaysInMonth(Year, Month))
            {
                day -= 7;
            }
            return day;
        }
    }
}
