/*
 * Maps a group row in the Groups table and its channel ranges in GroupChannelRange, reading and
 * writing them with SQL CE queries through DBMgr. Static members count, list, look up and create
 * groups, and Create picks the next free key before calling Import to insert the row. Instance
 * members save, delete and test whether the group's ranges or assignments touch photocells or
 * areas whose schedules use particular behaviors. Save and Delete also push each change to the
 * controller through CommunicationMgr, and Save skips that step while
 * ConfigurationMgr.isImportProcessing is set. DisplayId equals GroupId when Project.LumicanVersion
 * is 2 and is GroupId + 1 otherwise.
 */
using System;
using System.Data.SqlServerCe;
using System.Collections.Generic;
using System.Linq;

using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    public class Group : IEntityListItem
    { 
        public const int MAX_GROUP_CHANNELRANGES = 16;

        #region Properties

        /// <summary>
        /// Overwritten on every read of Ranges, so the getter always reflects the database rather
        /// than an earlier result.
        /// </summary>
        private SortedList<int, GroupChannelRange> ranges;

        public int Id { get; set; }
        /// <summary>
        /// Set by GetAllGroups, GetGroup and Import: under LumicanVersion 2 it equals Id, otherwise
        /// it is Id + 1, so Id 0 shows as 1.
        /// </summary>
        public int DisplayId { get; set; }
        public string Description { get; set; }
        public byte EmbeddedNumber { get; set; }
        public bool IsDimmingGroup { get; set; }

        /// <summary>
        /// Picks the localized label from IsDimmingGroup, which is only loaded by GetAllGroups and
        /// Import, so groups from GetGroup or GetGroupsByChannel report non-dimming.
        /// </summary>
        public string TypeDescription
        {
            get
            {
                return !IsDimmingGroup
                       ? UI.StringResources.ConfigResources.NonDimming
                       : UI.StringResources.ConfigResources.Dimming;
            }
        }

        /// <summary>
        /// Queries the database on each access, so repeated reads cost a round trip each and
        /// callers that loop over it should keep the returned list.
        /// </summary>
        public SortedList<int, GroupChannelRange> Ranges
        {
            get
            {
                string selectQuery = @"SELECT GroupId, RangeStart, RangeStop, RangeIndex
                                   FROM   GroupChannelRange
                                   WHERE  GroupId = @groupId";

                List<SqlCeParameter> parameters = new List<SqlCeParameter>
                    {
                        new SqlCeParameter("@groupId", Id)
                    };

                // Display bounds are the stored bounds plus one, so a stored range 0 to 7 shows as
                // 1 to 8.
                List<GroupChannelRange> ranges = new List<GroupChannelRange>();
                
                using (SqlCeDataReader reader = DBMgr.GetQueryReader(selectQuery, parameters))
                {
                    while (reader.Read())
                    {
                        // The unboxing casts expect smallint and tinyint columns; a different
                        // column type or a null value makes the read throw InvalidCastException.
                        ranges.Add(new GroupChannelRange {GroupId = (short) reader["GroupId"], 
                                                          RangeStart = (short) reader["RangeStart"],
                                                          RangeStop = (short) reader["RangeStop"],
                                                          RangeIndex = (byte) reader["RangeIndex"],
                                                          RangeStartDisplay = (short) ((short) reader["RangeStart"] + 1),
                                                          RangeStopDisplay = (short)((short) reader["RangeStop"] + 1)
                        
                        });
                    }
                    
                    reader.Close();
                }

                this.ranges = new SortedList<int, GroupChannelRange>();
             
                foreach (GroupChannelRange range in ranges)
                {
                    // Ranges are keyed by RangeIndex; if two rows share an index, the first one
                    // read is kept and the later one is dropped.
                    if (!this.ranges.ContainsKey(range.RangeIndex))
                    {
                        this.ranges.Add(range.RangeIndex, range);
                    }
                }

                return this.ranges;
            }
        }

        public short GetGroupChannelRangeCount
        {
            get
            {
                // ExecScalar returns object; the as int? test turns a null or non-int result into
                // 0, and the short cast wraps counts above 32767.
                string selectQuery = "SELECT COUNT(*) FROM GroupChannelRange WHERE  GroupId = @groupId";

                return (short)((DBMgr.ExecScalar(selectQuery,
                                                  new List<string> { "@groupId" },
                                                  new List<object> { Id }) as int?) ?? 0);
            }
        }

        #endregion

        /// <summary>
        /// Returns the group count.
        /// </summary>
        /// <returns></returns>
        public static short GetGroupCount()
        {
            // Counts every group in the table; Save and Delete send this count to the controller
            // after each change.
            string selectQuery = "SELECT COUNT(*) FROM Groups";

            return (short)((DBMgr.ExecScalar(selectQuery,
                                              new List<string>(),
                                              new List<object>()) as int?) ?? 0);
        }

        /// <summary>
        /// Return all groups that are associaed 
        /// with a relay channel.
        /// </summary>
        /// <param name="channel"></param>
        /// <returns></returns>
        public static List<Group> GetGroupsByChannel(int channel)
        {
            List<Group> groups = new List<Group>();
            
            // Both bounds are inclusive and compared with stored values, not display values: a
            // stored range 4 to 9 matches channels 4 and 9. With no DISTINCT, a group with two
            // ranges covering the channel is returned twice.
            string selectQuery = @"SELECT g.Groupid, g.GroupDescription 
                            from groupchannelrange gcr, groups g
                           where gcr.groupid = g.groupid
                             and @channel >= gcr.rangestart
                             and @channel <= gcr.rangestop";

            List<SqlCeParameter> parameters = new List<SqlCeParameter>
                    {
                        new SqlCeParameter("@channel", channel)
                    };
            
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(selectQuery, parameters))
            {
                while (reader.Read())
                {
                    // Only Id and Description are filled, so DisplayId stays 0 and IsDimmingGroup
                    // stays false on these results.
                    groups.Add(new Group
                    {
                        Id = (short)reader["Groupid"],
                        Description = (reader["GroupDescription"]) == DBNull.Value
                                          ? string.Empty
                                          : (((string)reader["GroupDescription"]).Trim())
                    });
                }

                reader.Close();
            }

            return groups;
        }
        /// <summary>
        /// Gets a list of Groups and their Ids
        /// </summary>
        /// <returns></returns>
        public static List<Group> GetAllGroups()
        {
            List<Group> groups = new List<Group>();

            // Loads only group columns; each group's ranges are fetched later, when its Ranges
            // property is read.
            string selectQuery = @"SELECT GroupId, IsDimmingGroup, GroupDescription
                           FROM   Groups";

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(selectQuery, new List<SqlCeParameter>()))
            {
                while (reader.Read())
                {
                    groups.Add(new Group
                        {
                            Id = (short) reader["GroupId"],
                            IsDimmingGroup = ((bool)reader["IsDimmingGroup"]),
                            Description = (reader["GroupDescription"]) == DBNull.Value
                                              ? string.Empty
                                              : ((string)reader["GroupDescription"]).Trim(),
                            DisplayId = Project.LumicanVersion == 2 ? (short)reader["GroupId"] : (short)((short)reader["GroupId"] + 1)
                        });
                }

                reader.Close();
            }

            return groups;
        }
        /// <summary>
        /// Gets the group for the passed id.
        /// </summary>
        /// <param name="id">The group id.</param>
        /// <returns>Returns a group for the passed id.</returns>
        public static Group GetGroup(int id)
        {
            // When no row matches, this default Group is returned rather than null, with Id 0 and
            // a null Description.
            Group group = new Group();

            string selectQuery = @"SELECT GroupId, GroupDescription
                           FROM   Groups 
                           WHERE  GroupId = @id";

            List<SqlCeParameter> parameters = new List<SqlCeParameter> { new SqlCeParameter("@id", id) };

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(selectQuery, parameters))
            {
                if (reader.Read())
                {
                    group = new Group
                        {
                            Id = (short) reader["GroupId"],
                            Description = (reader["GroupDescription"]) == DBNull.Value
                                              ? string.Empty
                                              : ((string)reader["GroupDescription"]).Trim(),
                            DisplayId = Project.LumicanVersion == 2 ? (short)reader["GroupId"] : (short)((short)reader["GroupId"] + 1)
                        };
                }

                reader.Close();
            }

            return group;
        }
        /// <summary>
        /// Creates a new group and returns it to the caller.
        /// </summary>
        /// <returns></returns>
        public static Group Create()
        {
            short id;

            // The first argument to GetNextKey is 1 under LumicanVersion 2 and 0 otherwise, in
            // step with the DisplayId rule, which shows version 2 ids unchanged and other ids plus
            // one.
            if (Project.LumicanVersion == 2)
            {
                id = (short) DBMgr.GetNextKey(1, 
                    "SELECT GroupId FROM Groups ORDER BY GroupId", 
                    new List<SqlCeParameter>());
            }
            else
            {
                id = (short)DBMgr.GetNextKey(0,
                    "SELECT GroupId FROM Groups ORDER BY GroupId",
                    new List<SqlCeParameter>());
            }

            // A new group always starts as non-dimming with no description; Save must be called to
            // store a description and notify the controller.
            Group newGroup = Group.Import(id, false);

            return newGroup;
        }
        /// <summary>
        /// Imports a new group and returns it to the caller.
        /// </summary>
        /// <param name="groupId"></param>
        /// <param name="isDimmingGroup"></param>
        /// <returns></returns>
        public static Group Import(short groupId, bool isDimmingGroup)
        {
            // Only the key and the dimming flag are written, so GroupDescription keeps its column
            // default until Save runs.
            string insertQuery = @"INSERT INTO Groups (GroupId, IsDimmingGroup) 
                           VALUES (@GroupId, @isDimmingGroup)";

            List<string> columns = new List<string> 
                {"@GroupId", "@isDimmingGroup"
                };
            
            List<object> parms = new List<object> { groupId,
                                                    isDimmingGroup ? 1 : 0
                                                  };

            // Import writes only to the local database and does not notify the controller.
            DBMgr.ExecNonQuery(insertQuery, columns, parms);

            Group newGroup = new Group
                {
                    Id = groupId, 
                    IsDimmingGroup = isDimmingGroup, 
                    DisplayId = Project.LumicanVersion == 2 ? groupId : (short)(groupId + 1)
                };

            return newGroup;
        }
        /// <summary>
        /// Saves a Group that already exists.
        /// </summary>
        public void Save()
        {
            // During an import run the controller is not contacted and only the local row is
            // updated.
            if (!ConfigurationMgr.isImportProcessing)
            {
                CommunicationMgr.SaveGroup((short)Id, Description);
                // The count is read after Import has inserted the row, so it includes this group.
                CommunicationMgr.UpdateGroupCount(GetGroupCount());
            }

            // If no row has this Id, the update changes nothing, and the controller calls above
            // have still run.
            string updateQuery = @"UPDATE Groups 
                           SET    GroupDescription = @groupDescription,
                                  IsDimmingGroup = @isDimmingGroup
                           WHERE  GroupId = @groupId";

            List<string> parameters = new List<string>
                    {
                        "@groupDescription", "@isDimmingGroup", "@groupId"
                    };
            
            List<object> values = new List<object>
                    {
                        Description, IsDimmingGroup, Id
                    };
            
            DBMgr.ExecNonQuery(updateQuery, parameters, values);
        }
        /// <summary>
        /// Updates only the dimming flag and, unlike Save, sends nothing to the controller.
        /// </summary>
        public void SaveDimming()
        {
            string updateQuery = @"UPDATE Groups 
                           SET    IsDimmingGroup = @isDimmingGroup
                           WHERE  GroupId = @groupId";

            List<string> parameters = new List<string>
                    {
                        "@isDimmingGroup", "@groupId"
                    };

            List<object> values = new List<object>
                    {
                        IsDimmingGroup, Id
                    };

            DBMgr.ExecNonQuery(updateQuery, parameters, values);
        }
        /// <summary>
        /// Deletes a group.
        /// </summary>
        public void Delete()
        {
            // Each range is removed from the controller before the group itself, then the
            // group's ranges and its row locally.
            foreach (GroupChannelRange range in Ranges.Values)
            {
                // Ranges reloads from the database, so exactly the stored ranges are removed from
                // the controller, each by its group and range index.
                CommunicationMgr.DeleteGroupChannelRange((short)range.GroupId, range.RangeIndex);
            }

            // The group is removed from the controller only after all of its ranges.
            CommunicationMgr.DeleteGroup((short)Id);
            
            string deleteQuery = "DELETE Groups WHERE GroupId = @groupId";
            
            List<string> parameters = new List<string>
                    {
                        "@groupId"
                    };
            
            List<object> values = new List<object>
                    {
                        Id
                    };

            // The same parameter and value lists serve both deletes, since each filters on GroupId
            // alone.
            DBMgr.ExecNonQuery(deleteQuery, parameters, values);
            DBMgr.ExecNonQuery("DELETE GroupChannelRange WHERE GroupId = @groupId", parameters, values);
            // Sent after the local delete, so the count no longer includes this group.
            CommunicationMgr.UpdateGroupCount(GetGroupCount());
        }
        /// <summary>
        /// Returns whether any relay within this group's channel ranges is assigned to a photocell.
        /// </summary>
        /// <returns></returns>
        public bool AreRelaysAssignedToPhotocell()
        {
            // Counts relays whose channel lies inclusively inside any range of this group and
            // which appear in PhotocellRelays; one such relay is enough for true.
            string selectQuery = @"SELECT COUNT(*) FROM Groups g, Groupchannelrange gcr, Relay r, PhotocellRelays pr WHERE g.GroupId = gcr.GroupId and r.RelayChannel >= gcr.RangeStart and r.RelayChannel <= gcr.RangeStop and r.RelayId = pr.RelayId and g.groupId = @groupId";
         

            int count = (int) DBMgr.ExecScalar(selectQuery,
                                               new List<string> { "@groupId" },
                                               new List<object> { Id });

            return count > 0;
        }
       
        /// <summary>
        /// Returns the next range index supported by the device.
        /// </summary>
        /// <returns></returns>
        public int GetNextChannelRange()
        {
            // Existing indexes are read in ascending order for GetNextKey, which is given 1 as its
            // first argument, as Create does under LumicanVersion 2.
            string query = @"SELECT RangeIndex 
                           FROM   GroupChannelRange
                           WHERE  GroupId = @GroupId
                           ORDER BY RangeIndex";

            return DBMgr.GetNextKey(1, query, new List<SqlCeParameter> { new SqlCeParameter("@GroupId", Id) });
        }
        /// <summary>
        /// Checks to see if a group is already assigned to a photocell
        /// </summary>
        /// <returns></returns>
public bool IsGroupAlreadyAssignedToaPhotocell ()
    {
        // True when this group is linked to any photocell at all.
        string selectQuery = "SELECT COUNT(*) FROM PhotocellGroups WHERE GroupId = @groupId ";
                           

        int count = (int)DBMgr.ExecScalar(selectQuery,
                                            new List<string> { "@groupId"},
                                            new List<object> { Id });

        return count > 0;
    }
/// <summary>
/// Checks to see if a group is already assigned to the photocell
/// </summary>
/// <returns></returns>
public bool IsGroupAlreadyAssignedToThisPhotocell (int PhotoCellId)
{
    // True only for a link between this group and the given photocell.
    string selectQuery = "SELECT COUNT(*) FROM PhotocellGroups WHERE GroupId = @groupId   AND PhotocellId = @photocellId ";
                           

        int count = (int)DBMgr.ExecScalar(selectQuery,
                                            new List<string> { "@groupId",  
                                                               "@photocellId" },
                                            new List<object> { Id, PhotoCellId });

    return count > 0;
}

///<summary>
/// Returns whether this group's channel ranges overlap the ranges of a group assigned to a photocell 
/// </summary>
/// <returns></returns>
        public bool AreRelaysAssignedToGroupAssignedToPhotocell()
        {
            // The four BETWEEN tests catch every overlap of two inclusive intervals: 2–5 and 4–9
            // meet because 4 falls in 2–5, and 1–10 against 3–4 matches through the inner bounds.
            // The NOT clause removes a range paired with itself, but another overlapping range of
            // this same group still counts if this group is assigned to a photocell.
            string selectQuery = @"SELECT COUNT(*) FROM Groupchannelrange gcr1, Groupchannelrange gcr2, PhotocellGroups pg WHERE (gcr1.RangeStart BETWEEN gcr2.RangeStart AND gcr2.RangeStop OR gcr1.RangeStop BETWEEN gcr2.RangeStart AND gcr2.RangeStop OR gcr2.RangeStart BETWEEN gcr1.RangeStart AND gcr1.RangeStop OR gcr2.RangeStop BETWEEN gcr1.RangeStart AND gcr1.RangeStop ) AND not (gcr1.GroupId = gcr2.GroupId and gcr1.RangeIndex = gcr2.RangeIndex) AND gcr1.GroupId = @groupId AND gcr2.GroupId = pg.GroupId ";

            int count = (int)DBMgr.ExecScalar(selectQuery,
                                               new List<string> { "@groupId" },
                                               new List<object> { Id });

            return count > 0;
        }

        /// <summary>
        /// Walks every area, and for each schedule using partial on/off behavior checks the area's
        /// switch buttons, occupancy sensors and photocells for this group. Devices key their
        /// groups by Description followed by Id, so Description "Hall" with Id 3 is found under
        /// "Hall3".
        /// </summary>
        public bool isGroupAssignedToAreaWithPartialOnOff ()
        {
            bool Answer = false;

            List<Area> areas = Area.GetAllAreas();

            foreach (Area area in areas)
            {

                foreach (Schedule schedule in area.Schedules.Values)
                {
                    if (schedule.UsesPartialOnOffBehavior())
                    {
                        foreach (SwitchButton switchbutton in area.SwitchButtons)
                        {
                            if (switchbutton.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                // This break leaves only the device loop; the checks after each
                                // loop carry the result out through the schedule and area loops.
                                break;
                            }
                        }
                        // Any match stops the scan; without these checks the outer loops would
                        // keep running even though the result is already true.
                        if (Answer) break;

                        foreach (OccSensor occsensor in area.OccSensors)
                        {
                            if (occsensor.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                break;
                            }
                        }
                        if (Answer) break;

                        foreach (Photocell photocell in area.Photocells.Values)
                        {
                            if (photocell.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                break;
                            }
                        }
                        if (Answer) break;


                    }

                }
                // Exits the area loop once any area has produced a match.
                if (Answer) break;

            }
            return Answer;
        }
        /// <summary>
        /// Same walk as isGroupAssignedToAreaWithPartialOnOff, but it tests schedules for strict
        /// non-dimming behavior; the same Description + Id key is used, as is the same chain of
        /// breaks.
        /// </summary>
        public bool isGroupAssignedToAreaWithStrictNonDimmingBehavior()
        {
            bool Answer = false;

            List<Area> areas = Area.GetAllAreas();

            foreach (Area area in areas)
            {
                foreach (Schedule schedule in area.Schedules.Values)
                {
                    // The device checks do not depend on the schedule, so they repeat for each
                    // matching schedule in an area until one finds the group.
                    if (schedule.UsesStrictNonDimmingBehavior())
                    {
                        foreach (SwitchButton switchbutton in area.SwitchButtons)
                        {
                            if (switchbutton.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                break;
                            }
                        }
                        if (Answer) break;

                        foreach (OccSensor occsensor in area.OccSensors)
                        {
                            if (occsensor.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                break;
                            }
                        }
                        if (Answer) break;

                        foreach (Photocell photocell in area.Photocells.Values)
                        {
                            if (photocell.Groups.ContainsKey(Description + Id))
                            {
                                Answer = true;
                                break;
                            }
                        }
                        if (Answer) break;

                    }

                }
                if (Answer) break;

            }
            return Answer;
        }

    }
}
