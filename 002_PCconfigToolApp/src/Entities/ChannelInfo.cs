/*
 * Keeps per-node channel ranges in the ChannelInfo table through DBMgr. Every method issues one
 * parameterized statement and no state is held between calls, so none of the methods here reads
 * the three properties. Lookups by node keep the last row returned. A node with no row reports
 * false from the existence check but {0, 0} from the range read, so callers that must tell these
 * apart check existence first.
 */
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    public class ChannelInfo
    {
        public byte NodeId { get; set; }
        public int StartingChannelNumber { get; set; }
        public int EndingChannelNumber { get; set; }

        /// <summary>
        /// Inserts one row from the arguments, not from this instance's properties. The name and
        /// value lists are built in matching order, so a parameter added to one needs an entry at
        /// the same position in the other. This method does not look for an existing row for the
        /// node first.
        /// </summary>
        public void SaveChannelNumber(byte nodeId, int startingChannelNumber, int endingChannelNumber)
        {
            Logger.LogMessage("ChannelInfo.SaveChannelNumber , start : " + startingChannelNumber + "end : " + endingChannelNumber);
            string query = @"INSERT INTO ChannelInfo (NodeId, StartingChannelNumber, EndingChannelNumber)
                            VALUES(@nodeId, @startingChannelNumber, @endingChannelNumber)";
            List<string> paramName = new List<string>()
            {
                "@nodeId", "@startingChannelNumber", "@endingChannelNumber"
            };
            List<object> paramValue = new List<object>()
            {
                nodeId, startingChannelNumber, endingChannelNumber
            };
            DBMgr.ExecNonQuery(query, paramName, paramValue);
        }


        
        /// <summary>
        /// Determines if a specified node has had its channel numbers assigned in the ChannelInfo table
        /// </summary>
        /// <param name="nodeId">The node id of the device</param>
        /// <returns>True if it exists, False if it doesn't</returns>
        public static bool IsChannelNumberAssigned(byte nodeId)
        {
            // -1 marks "not found": if the reader returns no row these stay -1 and the method
            // returns false. Example: no row for node 7 leaves -1 and -1, giving false; a stored
            // 0–15 range gives true, since 0 passes the >= 0 test.
            int startChannelNumber = -1;
            int endChannelNumber = -1;
            string query = @"SELECT StartingChannelNumber, EndingChannelNumber FROM ChannelInfo
                            WHERE NodeId = @nodeId";
            List<SqlCeParameter> queryParameters = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@nodeId", nodeId)
            };
            Logger.LogMessage("ChannelInfo.IsChannelNumberAssigned , nodeId: " + nodeId);
            using (SqlCeDataReader dr = DBMgr.GetQueryReader(query , queryParameters))
            {
                // With more than one row for the node, each pass overwrites the values, so the
                // last row read decides the result.
                while (dr.Read())
                {
                    Logger.LogMessage("StartingChannelNumber");
                    startChannelNumber = (int)dr["StartingChannelNumber"];
                    Logger.LogMessage("EndingChannelNumber");
                    endChannelNumber = (int)dr["EndingChannelNumber"];
                }
                dr.Close();
            }
            Logger.LogMessage("startChannelNumber : " + startChannelNumber + "endChannelNumber : " + endChannelNumber);
            if (startChannelNumber >= 0 && endChannelNumber >= 0)
            {
                Logger.LogMessage("returning true");
                return true;
            }
            Logger.LogMessage("returning false");
            return false;
        }

        public static int GetLastChannelNumber()
        {
            string query = @"SELECT EndingChannelNumber FROM ChannelInfo ORDER BY EndingChannelNumber";
            // Starts at 0, so an empty table returns 0, and so does a table holding only negative
            // ending numbers.
            int endingChannelNumber = 0;

            using (SqlCeDataReader dr = DBMgr.GetQueryReader(query, new List<SqlCeParameter>()))
            {
                // The running maximum finds the largest value whatever the row order; for stored
                // ends 15, 31 and 47 it returns 47.
                while (dr.Read())
                {
                    int val = (int)dr["EndingChannelNumber"];
                    Logger.LogMessage("endingChannelNumber : " + val);
                    if (val > endingChannelNumber)
                    {
                        endingChannelNumber = val;
                    }
                }
            }
            Logger.LogMessage("GetLastChannelNumber : " + endingChannelNumber);
            return endingChannelNumber;
        }

        public static int[] GetAssignedChannelRange(byte nodeId)
        {
            Logger.LogMessage("Getting assigned channel range for node " + nodeId);

            // Index 0 holds the starting channel and index 1 the ending channel.
            int[] range = new int[2];

            // Left at 0 when no row matches, so a missing node yields {0, 0}, the same array as a
            // stored 0–0 range.
            int startChannelNumber = 0;
            int endChannelNumber = 0;

            string query = @"SELECT StartingChannelNumber, EndingChannelNumber FROM ChannelInfo
                            WHERE NodeId = @nodeId";
            List<SqlCeParameter> queryParameters = new List<SqlCeParameter>()
            {
                new SqlCeParameter("@nodeId", nodeId)
            };
            Logger.LogMessage("ChannelInfo.IsChannelNumberAssigned , nodeId: " + nodeId);
            using (SqlCeDataReader dr = DBMgr.GetQueryReader(query, queryParameters))
            {
                // If several rows match, the last one read wins.
                while (dr.Read())
                {
                    startChannelNumber = (int)dr["StartingChannelNumber"];
                    endChannelNumber = (int)dr["EndingChannelNumber"];
                }
                dr.Close();
            }

            range[0] = startChannelNumber;
            range[1] = endChannelNumber;

            return range;
        }

        /// <summary>
        /// Deletes the specified node id from the channel number assignment table
        /// </summary>
        /// <param name="nodeId"></param>
        public static void DeleteEntry(byte nodeId)
        {
            // Removes every row for the node; a node with no row leaves the table unchanged.
            string query = @"DELETE ChannelInfo WHERE NodeId = @nodeId";
            List<string> paramName = new List<string>()
            {
                "@nodeId"
            };
            List<object> paramValue = new List<object>()
            {
                nodeId
            };
            DBMgr.ExecNonQuery(query, paramName, paramValue);
        }
    }
}
