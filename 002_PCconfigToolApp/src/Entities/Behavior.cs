using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.Entities
{
    /// <summary>
    /// One database behaviour id with its localized display text.
    /// </summary>
    public class Behavior
    {
        public int Id { get; set; }
        public string Description { get; set; }

        /// <summary>
        /// Builds the list from every Behavior row, highest id first; an empty table gives an empty
        /// list.
        /// </summary>
        public static List<Behavior> GetAllBehaviors()
        {
            List<Behavior> behaviorList = new List<Behavior>();
            // The DESC order sets the order callers receive, so changing it reorders the list.
            string query = "SELECT BehaviorId " +
                           "FROM Behavior " +
                           "ORDER BY BehaviorId DESC";
            List<SqlCeParameter> paramList = new List<SqlCeParameter>();
            using (SqlCeDataReader sqlReader = DBMgr.GetQueryReader(query, paramList))
            {
                while (sqlReader.Read())
                {
                    Behavior behavior = new Behavior
                    {
                        Id = (byte)sqlReader["BehaviorId"],
                        Description = GetBehaviorDescription((byte)sqlReader["BehaviorId"])
                    };
                    behaviorList.Add(behavior);
                }
                sqlReader.Close();
            }
            return behaviorList;
        }

        /// <summary>
        /// Maps ids 1 to 14 to resource strings; any other id, including 0 or a negative one, gets
        /// an empty string.
        /// </summary>
        public static string GetBehaviorDescription(int behaviorId)
        {
            string behaviorDescription = string.Empty;
            switch (behaviorId)
            {
                case 1: behaviorDescription = ControlResources.BehaviorA; break;
                case 2: behaviorDescription = ControlResources.BehaviorB; break;
                case 3: behaviorDescription = ControlResources.BehaviorC; break;
                case 4: behaviorDescription = ControlResources.BehaviorD; break;
                case 5: behaviorDescription = ControlResources.BehaviorE; break;
                case 6: behaviorDescription = ControlResources.BehaviorF; break;
                case 7: behaviorDescription = ControlResources.BehaviorG; break;
                case 8: behaviorDescription = ControlResources.BehaviorH; break;
                case 9: behaviorDescription = ControlResources.BehaviorI; break;
                case 10: behaviorDescription = ControlResources.BehaviorJ; break;
                case 11: behaviorDescription = ControlResources.BehaviorK; break;
                case 12: behaviorDescription = ControlResources.BehaviorL; break;                
                case 13: behaviorDescription = ControlResources.BehaviorM; break;
                case 14: behaviorDescription = ControlResources.BehaviorN; break;
            }
            return behaviorDescription;
        }

        // used internally. partial ON / OFF behaviors allow the user to perform
        // an off only or on only function during a timed override instead of a full ON / OFF toggle
        public static bool isPartialOnOffBehavior(int behaviorId)
        {
            // Only ids 13 and 14 count; a new timed on-only or off-only id must be added here too.
            if (behaviorId == 13 ||            // on only timed
                behaviorId == 14)              // off only timed
                return true;

            return false;
        }

        // used internally. strict non-dimming behaviors don't allow the user to adjust the dim level
        // for things like off only and on only functions which are clearly non-dimming
        // but may not cover off only at a load level or on only at a zone level since those need
        // to allow dim level adjustments to give that function an energy savings true up
        public static bool isStrictNonDimmingBehavior(int behaviorId)
        {
            // Only id 12 blocks dim adjustment; ids 13 and 14 are not included here.
            if (behaviorId == 12)          // phased occ behavior
                return true;

            return false;
        }
    }
}
