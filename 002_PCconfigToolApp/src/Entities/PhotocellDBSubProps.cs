using DBSub = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// Loop photocell settings under SystemConfigDBSubProps.Timer.
    /// </summary>
    public enum SystemConfigPhotocellConfigDBSubProps : byte
    {
        ClosedLoop = (byte)DBSub.DaylightHarvestingMode,
        DaylightHarvestingSpeed = (byte)DBSub.DaylightHarvestingSpeed,
        GuardBandSize = (byte)DBSub.GuardBandSize,
        TargetLevel = (byte)DBSub.ClosedLoopTargetLevel,
        NoBlinkMode = (byte)DBSub.AvoidFlashMode
    }

    /// <summary>
    /// The zone list under SystemConfigDBSubProps.Timer.
    /// </summary>
    public enum SystemConfigTimerDBSubProps : byte
    {
        PhotoZoneSingle = (byte)DBSub.OpenLoopZoneConfiguration
    }

    /// <summary>
    /// The fields of one zone in the PhotoZoneSingle list.
    /// </summary>
    public enum SystemConfigTimerPhotoZoneSingleDBSubProps : byte
    {
        ZoneOne = (byte)DBSub.ZoneGainNumerator
    }

    /// <summary>
    /// The fields of one trigger-point zone.
    /// </summary>
    public enum SystemConfigTimerPhotocellTriggerPointDBSubProps : byte
    {
        ZoneValueOne = (byte)DBSub.PCThresholdPairRising
    }

    /// <summary>
    /// A closed-loop photocell's demand-response settings: the target levels and the flag that
    /// selects them over the project-wide targets.
    /// </summary>
    public enum DBSubTimerDRProps : byte
    {
        Setting = (byte)DBSub.DRPhotocellClosedLoopTargetList,
        DemandResponseConfig = (byte)DBSub.DRPhotocellClosedLoopLocalFlag
    }

    /// <summary>
    /// The physical device type written to an analog input port.
    /// </summary>
    public enum SpecificDeviceTypes : byte
    {
        ALARMINPUT_PHOTOCELL = (byte)EmbeddedDeviceType.Photocell
    }
}
