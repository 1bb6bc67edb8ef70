/*
 * Gives occupancy-sensor names to members of two property enums, DBSub and MetaDBSub, so callers
 * can write a sensor's port settings by role. The names are compile-time aliases for the enum
 * values.
 */
using DBSub = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;
using MetaDBSub = PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps;

namespace GSBackend
{
    /// <summary>
    /// The system configuration properties an occupancy sensor's port is written with.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// These target DBSub properties; the meta-properties below use the separate MetaDBSub
        /// enum.
        /// </summary>
        public const DBSub SYSCONFIGDB_SUBPROP_DEVICETYPE = DBSub.FundamentalType;
        public const DBSub SYSCONFIGDB_SUBPROP_OCCSENSOR_ONDELAY = DBSub.OnDelayTime;
        public const DBSub SYSCONFIGDB_SUBPROP_OCCSENSOR_ENABLED = DBSub.EnableDisable;
        public const DBSub SYSCONFIGDB_SUBPROP_OCCSENSOR_INITIAL_LEVEL = DBSub.ConfiguredOnLevel;
        public const DBSub SYSCONFIGDB_SUBPROP_OCCSENSOR_PARTIAL_LEVEL = DBSub.PartialOnOffLevels;
        public const DBSub SYSCONFIGDB_SUBPROP_OCCSCHEDULES = DBSub.CurrentDeviceSchedules;
        public const DBSub SYSCONFIGDB_SUBPROP_TIME = DBSub.Timestamp;

        public const MetaDBSub SYSCONFIGMETADB_SUBPROP_DEVICEID = MetaDBSub.UserDefinedId;
        public const MetaDBSub SYSCONFIGMETADB_SUBPROP_DEVICEDESCRIP = MetaDBSub.DeviceDescription;
        /// <summary>
        /// Has no named member; it is the value one above Configured, so renumbering MetaDBSub
        /// shifts it.
        /// </summary>
        public const MetaDBSub SYSCONFIGMETADB_SUBPROP_OCCSENSOR_CURVE_FAMILY = MetaDBSub.Configured + 1;
    }
}
