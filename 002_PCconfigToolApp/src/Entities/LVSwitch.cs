/*
 * Maps rows of the LVSwitch table in a SQL Server Compact database to objects, reading through
 * DBMgr query readers and writing through DBMgr.ExecNonQuery with named parameters. Lookups go by
 * either the table key or UserDefinedId. Create takes a new key from DBMgr.GetNextKey before
 * inserting, and Save writes back only UserDefinedId for an existing key.
 */
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    public class LVSwitch
    {
        public short LVSwitchId { get; set; }
        public short? UserDefinedId { get; set; }
        public short AIBoardId { get; set; }

        public static LVSwitch GetLVSwitchByUserDefinedId(short userDefinedId)
        {
            // Stays null when no row matches, and only the first row is read if several rows share
            // the UserDefinedId.
            LVSwitch record = null;
            var sql = @"SELECT LVSwitchId, UserDefinedId, AIBoardId 
                           FROM   LVSwitch 
                           WHERE  UserDefinedId = @userDefinedId";

            var parms = new List<SqlCeParameter>() {
                new SqlCeParameter ("@userDefinedId", userDefinedId) };

            using (var reader = DBMgr.GetQueryReader(sql, parms))
            {
                if (reader.Read())
                {
                    // The "as short?" conversion turns a database NULL into null, while the direct
                    // (short) casts expect non-null values.
                    record = new LVSwitch()
                    {
                        LVSwitchId = (short)reader["LVSwitchId"],
                        UserDefinedId = reader["UserDefinedId"] as short?,
                        AIBoardId = (short)reader["AIBoardId"],
                    };
                }
                reader.Close();
                return record;
            }
        }

        public static LVSwitch GetLVSwitch(short id)
        {
            // Unlike the lookup by UserDefinedId, a missing row yields this empty object with
            // LVSwitchId 0 rather than null, and AIBoardId is never selected, so it stays 0 even
            // when a row is found.
            var lv = new LVSwitch();
            string sql = @"SELECT LVSwitchId, UserDefinedId
                           FROM   LVSwitch 
                           WHERE  LVSwitchId = @id";

            var parms = new List<SqlCeParameter>() {
                new SqlCeParameter ("@id", id) };

            using (var reader = DBMgr.GetQueryReader(sql, parms))
            {
                if (reader.Read())
                {
                    lv = new LVSwitch()
                    {
                        LVSwitchId = (short)reader["LVSwitchId"],
                        UserDefinedId = reader["UserDefinedId"] as short?,
                    };
                }
                reader.Close();
                return lv;
            }
        }

        public static LVSwitch Create(short aiBoardId, short userDefinedId)
        {
            // The new key comes from DBMgr.GetNextKey run over the existing keys in ascending
            // order, and the int it returns is narrowed to short for the returned object.
            int newId = DBMgr.GetNextKey(1, "SELECT LVSwitchId FROM LVSwitch ORDER BY LVSwitchId", new List<SqlCeParameter>());
            var sql = @"INSERT INTO LVSwitch (LVSwitchId, AIBoardId, UserDefinedId)
                           VALUES (@LVSwitchId, @AIBoardId, @UserDefinedId)";
            var names = new List<string>() {
                "@LVSwitchId", "@AIBoardId", "@UserDefinedId"  };
            var values = new List<object>() {
                newId, aiBoardId, userDefinedId };
            DBMgr.ExecNonQuery(sql, names, values);
            // The returned object is built from the arguments, not read back from the table.
            return new LVSwitch() { LVSwitchId = (short)newId, UserDefinedId = userDefinedId, AIBoardId = aiBoardId };
        }

        /// <summary>
        /// Only UserDefinedId is written, so changes to AIBoardId on this object are not saved, and
        /// no row changes if LVSwitchId matches nothing.
        /// </summary>
        public void Save()
        {
            var sql = @"UPDATE LVSwitch 
                           SET    UserDefinedId = @userDefinedId
                           WHERE  LVSwitchId = @id";
            var names = new List<string>() {
                  "@userDefinedId", "@id"};
            var values = new List<object>() {
                 this.UserDefinedId, this.LVSwitchId  };
            DBMgr.ExecNonQuery(sql, names, values);
        }
    }
}
