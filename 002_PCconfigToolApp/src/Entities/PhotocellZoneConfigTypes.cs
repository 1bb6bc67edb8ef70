using DBSub = PrinoNo.LumaCANTranslate.SystemConfigDBSubProps;
using MetaDBSub = PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// The configuration record of a photocell zone: trigger-point zones live under the set-point
    /// handling record, open-loop zones under the analog photocell configuration.
    /// </summary>
    public enum ConfigType : byte
    {
        TriggerPointPhotocellZoneConfig = (byte)DBSub.PhotocellSetPointHandling,
        OpenLoopPhotocellConfig = (byte)DBSub.AnalogPhotocellConfiguration
    }

    /// <summary>
    /// The fields of a photocell zone within its ConfigType record.
    /// </summary>
    public enum ConfigSubType : byte
    {
        // Trigger point: one threshold pair per zone.
        TriggerPointPhotocellZoneZoneValOneType = (byte)DBSub.PCThresholdPairRising,
        TriggerPointPhotocellZoneZoneValTwoType = (byte)DBSub.PCThresholdPairFalling,
        PTZoneGroupConfigured = (byte)DBSub.PCThresholdPairGroupChannelControl,
        PTZoneRelayConfig = (byte)DBSub.PCThresholdPairChannelList,
        PTZoneGroupConfig = (byte)DBSub.PCThresholdPairGroupNumber,
        TriggerPointPhotocellZoneZoneConfigured = (byte)DBSub.PCThresholdPairConfigured,
        TriggerPointPhotocellZoneZoneDescription = (byte)MetaDBSub.BinaryPCZoneDescription,

        // Open loop: the zone list, then the fields of one zone.
        OpenLoopPhotocellZoneConfig = (byte)DBSub.OpenLoopZoneConfiguration,
        PhotocellCaptionConfigured = (byte)DBSub.ZoneGroupChannelControl,
        PhotocellCaptionRelayConfig = (byte)DBSub.ZoneChannelList,
        PhotocellCaptionGroup = (byte)DBSub.ZoneGroupNumber,
        OpenLoopPhotocellZoneZoneValOne = (byte)DBSub.ZoneGainNumerator,
        OpenLoopPhotocellZoneZoneValTwo = (byte)DBSub.ZoneGainDenominator,
        PhotocellCaptionLiveCondition = (byte)DBSub.ZoneConfigured,
        OpenLoopPhotocellZoneZoneDescription = (byte)MetaDBSub.AnalogPCZoneDescription
    }
}
