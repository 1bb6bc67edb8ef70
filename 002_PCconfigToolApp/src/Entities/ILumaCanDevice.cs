/*
 * Describes a device addressed by byte Subnet and NodeId; only TypeDescription is settable.
 */
namespace PCconfigToolApp.Entities
{
    public interface ILumaCanDevice
    {
        byte Subnet { get; }
        byte NodeId { get; }
        string LumaCANAddress { get; }
        string TypeDescription { get; set; }
        string Description { get; }
    }
}
