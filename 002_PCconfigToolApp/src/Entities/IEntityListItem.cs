/*
 * Requires implementers to expose a read-only integer Id and Description.
 */
namespace PCconfigToolApp.Entities
{
    public interface IEntityListItem
    {
        int Id { get; }
        string Description { get; }
    }
}
