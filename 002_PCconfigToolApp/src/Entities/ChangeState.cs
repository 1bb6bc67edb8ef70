namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// The change flag written to a device record's metadata on export.
    /// </summary>
    public enum ChangeState : byte
    {
        NewRecord = 1
    }
}
