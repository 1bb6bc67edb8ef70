/*
 * Holds compile-time maximum lengths for text columns in the SqlCE database: descriptive text
 * fields allow 50 characters, while project, calendar and schedule names allow 25.
 */
namespace PCconfigToolApp.DataAccess
{
    /// <summary>
    /// Max field length that can be fit in SqlCE DBs.
    /// </summary>
    public class DBFieldLengths
    {
        /// <summary>
        /// Being const, these values are copied into each caller at compile time, so a change here
        /// needs dependent assemblies rebuilt to take effect.
        /// </summary>
        public const int areaDescription = 50;
        public const int RelayPanelDescription = 50;
        public const int BACnetDeviceName = 50;
        public const int BACnetDeviceDescription = 50;
        public const int BACnetDeviceLocation = 50;
        public const int RelayDescription = 50;
        public const int AIBoardDescription = 50;
        public const int StandardDeviceDescription = 50;
        public const int DigitalSwitchDescription = 50;
        public const int DigitalSwitchButtonDescription = 50;
        public const int GroupDescription = 50;
        public const int OccupancySensorDescription = 50;
        public const int PhotocellDescription = 50;
        public const int PhotocellZoneDescription = 50;
        public const int ProjectName = 25;
        public const int CalendarName = 25;
        public const int ScheduleName = 25;
    }
}
