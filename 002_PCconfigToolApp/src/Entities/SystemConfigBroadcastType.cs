namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// The port number that addresses a relay panel's own configuration (its config MPU).
    /// </summary>
    public enum SystemConfigBroadcastType : byte
    {
        RelayPanelConfig = 100
    }
}
