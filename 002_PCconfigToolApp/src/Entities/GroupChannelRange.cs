/*
 * Models one contiguous channel range of a group, keyed by GroupId plus RangeIndex, and keeps the
 * object, its GroupChannelRange table row (through DBMgr) and the device copy (through
 * CommunicationMgr) in step. Create builds the object, pushes it to the device unless an import is
 * running, then inserts the row. Save and Delete act on the device first and then update or delete
 * the row. RemoveChannelFromRange narrows or splits a range in memory, possibly creating a second
 * range, and finishes by either deleting or saving this one.
 */
namespace PCconfigToolApp.Entities
{
    #region Usings

    using PCconfigToolApp.DataAccess;
    using System;
    using System.Collections.Generic;
    using System.Data.SqlServerCe;
    using System.Windows.Forms;

    #endregion    
    public class GroupChannelRange
    {
        #region Public Properties

        public int GroupId
        {
            get;
            set;
        }
        
        public byte RangeIndex
        {
            get;
            set;
        }
        
        public int RangeStart
        {
            get;
            set;
        }
        
        public int RangeStop
        {
            get;
            set;
        }

        /// <summary>
        /// Create sets this to RangeStart + 1, so a stored 0 shows as 1. Later changes to
        /// RangeStart, such as those made by RemoveChannelFromRange, do not update it.
        /// </summary>
        public int RangeStartDisplay
        {
            get;
            set;
        }

        public int RangeStopDisplay
        {
            get;
            set;
        }

        public bool IsNew
        {
            get;
            set;
        }

        #endregion
        
        #region Methods
        /// <summary>
        /// Stored RangeStart and RangeStop are zero-based, and both bounds are inclusive.
        /// </summary>
        public static GroupChannelRange Create(int groupId, int rangeStart, int rangeStop,byte rangeIndex)
        {
            GroupChannelRange newGroupChannelRange = new GroupChannelRange() { GroupId = groupId,RangeIndex = rangeIndex, RangeStart = rangeStart, RangeStop = rangeStop, RangeStartDisplay = rangeStart + 1 , RangeStopDisplay = rangeStop + 1 };

            // During an import only the table row is written, and the device is not updated.
            if (!ConfigurationMgr.isImportProcessing)
            {
                newGroupChannelRange.Export();
            }

            string command = @"INSERT INTO GroupChannelRange (GroupId, RangeIndex, RangeStart, RangeStop)
                          VALUES (@GroupId, @RangeIndex, @RangeStart, @RangeStop)";

            List<string> parameterNames = new List<string> { "@GroupId", "@RangeIndex", "@RangeStart", "@RangeStop" };
            List<object> parameterValues = new List<object> { groupId, rangeIndex, rangeStart, rangeStop };

            DBMgr.ExecNonQuery(command, parameterNames, parameterValues);

            return newGroupChannelRange;
        }

        public void Save()
        {
            Export();

            string command = @"UPDATE GroupChannelRange
                           SET    RangeStart = @RangeStart,
                                  RangeStop = @RangeStop
                           WHERE  GroupId = @GroupId AND
                                  RangeIndex = @RangeIndex";

            List<string> parameterNames = new List<string> { "@RangeStart","@RangeStop", "@GroupId", "@RangeIndex" };
            List<object> parameterValues = new List<object> { RangeStart, RangeStop, GroupId, RangeIndex };

            DBMgr.ExecNonQuery(command, parameterNames, parameterValues);
        }

        public void Delete()
        {
            // The device side is removed before the row, and GroupId is cast to short.
            CommunicationMgr.DeleteGroupChannelRange((short)GroupId, RangeIndex);

            string command = @"DELETE GroupChannelRange
                           WHERE  GroupId = @GroupId AND
                                  RangeIndex = @RangeIndex";

            List<string> parameterNames = new List<string> { "@GroupId", "@RangeIndex" };
            List<object> parameterValues = new List<object> { GroupId, RangeIndex };

            DBMgr.ExecNonQuery(command, parameterNames, parameterValues);
        }

        public void Export()
        {
            // The int values are cast to short, so values above 32767 do not fit.
            CommunicationMgr.UpdateGroupChannelRange((short)GroupId, RangeIndex, (short)RangeStart, (short)RangeStop);
        }

        /// <summary>
        /// channelRangesNum is the caller's current count of ranges, and a split that adds one is
        /// only allowed while it is below 16.
        /// </summary>
        public void RemoveChannelFromRange(int channel, int channelRangesNum)
        {
            Logger.LogMessage("RemoveChannelFromRange channel : " + channel + "channelRangesNum : " + channelRangesNum);
            // A single-channel range is deleted outright, without checking that it holds the
            // channel.
            if (this.RangeStart == this.RangeStop)
            {
                this.Delete();
                return;
            }

            // A two-channel range collapses to the other channel. For example, removing 5 from
            // 5..6 leaves 6..6, so the loop below finds no match and only Save runs.
            if (this.RangeStop - this.RangeStart == 1)
            {
                if (this.RangeStart == channel)
                {
                    this.RangeStart = this.RangeStop;
                }
                else
                {
                    this.RangeStop = this.RangeStart;
                }
            }

            // The bounds are re-read on each pass because the body moves them. For example,
            // removing 3 from 3..7 gives 4..7. Removing 5 from 3..7 creates 6..7 and leaves this
            // range as 3..4.
            for (int channelRangeIndex = RangeStart; channelRangeIndex <= RangeStop; channelRangeIndex++)
            {
                if (channelRangeIndex == channel)
                {
                    if (channelRangeIndex == RangeStart)
                    {
                        RangeStart++;
                        continue;
                    }
                    else if (channelRangeIndex == RangeStop)
                    {
                        RangeStop--;
                        continue;
                    }
                    else if (channelRangesNum < 16)
                    {
                        // The new range's RangeIndex comes from DBMgr.GetNextKey over this group's
                        // existing indexes.
                        int newRangeIndex = DBMgr.GetNextKey(1, "SELECT RangeIndex FROM GroupChannelRange WHERE GroupId=@groupId ORDER BY RangeIndex",new List<SqlCeParameter> { new SqlCeParameter("@groupId", this.GroupId) });
                        GroupChannelRange.Create(this.GroupId, channelRangeIndex+ 1, this.RangeStop, (byte)newRangeIndex);
                        this.RangeStop = channelRangeIndex - 1;
                        continue;
                    }
                    // removing the Channel Range since its impossible to save it
                    this.Delete();
					MessageBox.Show("The GroupChannelRange is being deleted since the number of channel ranges has exceeded the limit");
                    return;
                }
            }
            // This also runs when the channel lay outside the range, rewriting the unchanged
            // bounds to the device and the table.
            this.Save();
        }
        #endregion
        #region Constructor

        public GroupChannelRange ()
        {
        }
        #endregion

    }

}
