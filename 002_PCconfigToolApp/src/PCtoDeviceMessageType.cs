namespace PCconfigToolApp
{
    /// <summary>
    /// Device type codes carried in device messages; 0 means no type is set.
    /// </summary>
    public enum DeviceType
    {
        Undefined = 0,

        // Sensors
        OccupancySensor = 0x1,
        OpenLoopPhotocell = 0x2,
        ClosedLoopPhotocell = 0x3,
        TriggerPointPhotocell = 0x4,

        // LV Buttons
        MomentaryContactLVSwitchButton = 0x5,
        MaintainedLVSwitchButton = 0x6,
        OnOffLVSwitchButton = 0x7,
        OnOnlyLVSwitchButton = 0x8,
        BrightenLVSwitchButton = 0x9,
        DimLVSwitchButton = 0xA,
        OffOnlyLVSwitchButton = 0xB,

        // DS Buttons
        MomentaryDSButton = 0xC,
        OnOnlyDSButton = 0xD,
        BrightenDSButton = 0xE,
        DimDSButton = 0xF,
        OffOnlyDSButton = 0x10,

        // Other
        KeySwitchButton = 0x11,
        LoadShedTrigger = 0x12,

        // DRC relays
        OffOnDRC = 0x13,
        DimmableDRC = 0x14
    }

    /// <summary>
    /// Several values repeat on purpose: Switch through ContactClosure share 1 to 4 with the first
    /// switch behaviours, so a value only has meaning with the field it was read from.
    /// </summary>
    public enum EmbeddedDeviceType
    {
        /// <summary>
        /// Zero marks an unconfigured device.
        /// </summary>
        NotConfigured                   = 0x0,

        // Inputs
        Switch                          = 1,
        OccupancySensor                 = 2,
        Photocell                       = 3,
        ContactClosure                  = 4,

        // Outputs
        Relay                           = 10,

        // Switch behaviors
        MomentaryContactSwitchButton    = 0x1,
        MaintainedSwitchButton          = 0x2,
        OnOffSwitchButton               = 0x3,
        MomentaryTimedSwitchButton      = 0x4,
        MaintainedTimedSwitchButton     = 0x5,
        OnOffTimedSwitchButton          = 0x6,
        OnOnlySwitchButton              = 0x7,
        BrightenSwitchButton            = 0x8,
        DimSwitchButton                 = 0x9,
        OffOnlySwitchButton             = 0xA,
        /// <summary>
        /// Values 0xB to 0xD must not be written into device messages.
        /// </summary>
        OnOnlyTimedSwitchButton         = 0xB,          // used internally only. not supported in actual msg types
        BrightenTimedSwitchButton       = 0xC,          // used internally only. not supported in actual msg types
        DimTimedSwitchButton            = 0xD           // used internally only. not supported in actual msg types
    }

    public enum EmbeddedDeviceContactClosureSubType
    {
        /// <summary>
        /// Subtype for an input configured as ContactClosure.
        /// </summary>
        LoadShed = 1,
    }
}
