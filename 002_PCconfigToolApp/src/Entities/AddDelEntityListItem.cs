using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// The trailing Add/Del row of an entity grid; it stands for no entity.
    /// </summary>
    public class AddDelEntityListItem : IEntityListItem
    {
        public int Id
        {
            get { return -1; }
        }

        public string Description
        {
            get { return CommonResources.AddDel; }
        }
    }
}
