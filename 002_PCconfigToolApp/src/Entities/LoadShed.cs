/*
 * Reads and writes load-shed settings in a SQL Server Compact database through DBMgr. Each reader
 * runs one SELECT through DBMgr.GetQueryReader and maps every row into one of three small structs:
 * the strategy catalogue, the strategy types with their enabled flag, and the per-project strategy
 * rows. Each writer passes a list of parameter names and a list of values to DBMgr.ExecNonQuery.
 * It can update a type's enabled flag or insert a project or relay strategy row. Every method is
 * static and keeps no state between calls.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    public class LoadShed
    {
        public const string defaultLoadShedAreaDescription = "Load Shed Area";
        public enum strategyType
        {
            NonDimming = 0x00,
            Dimming = 0x01,
            PhotoTarget = 0x02
        }

        /// <summary>
        /// One row of LoadShedStrategy: a strategy number and its text.
        /// </summary>
        public struct LoadShedStrategy
        {
            public byte strategyNumber;
            public string description;
        }

        /// <summary>
        /// One row of LoadShedStrategyType; type holds the StrategyTypeId byte and enabled holds
        /// its flag.
        /// </summary>
        public struct LoadShedStrategyType
        {
            public byte type;
            public string description;
            public bool enabled;
        }

        /// <summary>
        /// One row of ProjectLoadShedStrategy, pairing a strategy number with a type and its shed
        /// setting.
        /// </summary>
        public struct ProjectLoadShedStrategy
        {
            public byte strategyNumber;
            public byte type;
            public byte shedSetting;
        }

        /// <summary>
        /// Returns every strategy ordered by number, or an empty list for an empty table. The
        /// unboxing casts need StrategyNumber to come back as a byte and the description as a
        /// non-null string; otherwise the cast throws InvalidCastException.
        /// </summary>
        public static List<LoadShedStrategy> GetAllLoadShedStrategies()
        {
            List<LoadShedStrategy> strategies = new List<LoadShedStrategy>();
            
            string stmt = @"SELECT StrategyNumber, StrategyDescription 
                             FROM LoadShedStrategy
                            ORDER BY StrategyNumber";

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(stmt, new List<SqlCeParameter>()))
            {
                while (reader.Read())
                {
                    strategies.Add(new LoadShedStrategy
                        {                        
                            strategyNumber = (byte)reader["StrategyNumber"],
                            description = (string)reader["StrategyDescription"]
                        });
                }       
                reader.Close();
            }
            return strategies;
        }

        /// <summary>
        /// Looks up one type by id and reads only the first row. If no row matches, the default
        /// struct comes back with type 0, enabled false and a null description. The null
        /// description is how a caller can tell a missing row from a real NonDimming row.
        /// </summary>
        public static LoadShedStrategyType GetLoadShedStrategyType(LoadShed.strategyType stratType)
        {
            LoadShedStrategyType strategyType = new LoadShedStrategyType();

            String stmt = @"SELECT StrategyTypeId, TypeDescription, Enabled 
                           FROM LoadShedStrategyType
                           WHERE StrategyTypeId = @strategyTypeId
                           ORDER BY StrategyTypeId";

            List<SqlCeParameter> prams = new List<SqlCeParameter>( 
                new SqlCeParameter[] { new SqlCeParameter( "@strategyTypeId", stratType ) } );
            
            using (SqlCeDataReader reader = DBMgr.GetQueryReader(stmt, prams))
            {
                if (reader.Read())
                {
                    strategyType = new LoadShedStrategyType();
                    strategyType.type = (byte)reader["StrategyTypeId"];
                    strategyType.description = (string)reader["TypeDescription"];
                    strategyType.enabled = (bool)reader["Enabled"];                    
                }
                reader.Close();
            }
            return strategyType;
        }

        /// <summary>
        /// Returns all types ordered by id, one struct per row, or an empty list when the table is
        /// empty.
        /// </summary>
        public static List<LoadShedStrategyType> GetAllLoadShedStrategyTypes()
        {
            List<LoadShedStrategyType> strategyTypes = new List<LoadShedStrategyType>();

            String stmt = @"SELECT StrategyTypeId, TypeDescription, Enabled 
                           FROM LoadShedStrategyType
                           ORDER BY StrategyTypeId";

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(stmt, new List<SqlCeParameter>()))
            {
                while ( reader.Read() )
                {                   
                    strategyTypes.Add(new LoadShedStrategyType
                    {
                        type = (byte)reader["StrategyTypeId"],
                        description = (string)reader["TypeDescription"],
                        enabled = (bool)reader["Enabled"]
                    });
                }
                reader.Close();
            }
            return strategyTypes;
        }
 
        /// <summary>
        /// Returns the project rows for a single type, ordered by strategy number; if there are no
        /// matches the result is an empty list.
        /// </summary>
        public static List<ProjectLoadShedStrategy> GetProjectLoadShedStrategy(LoadShed.strategyType stratType)
        {
            List<ProjectLoadShedStrategy> strategies = new List<ProjectLoadShedStrategy>();

            String stmt = @"SELECT StrategyNumber, StrategyTypeId, ShedSetting 
                             FROM ProjectLoadShedStrategy
                            WHERE StrategyTypeId = @strategyTypeId
                            ORDER BY StrategyNumber";

            List<SqlCeParameter> prams = new List<SqlCeParameter>(
                new SqlCeParameter[] { new SqlCeParameter("@strategyTypeId", stratType) });

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(stmt, prams))
            {
                while ( reader.Read() )
                {                     
                    strategies.Add(new ProjectLoadShedStrategy
                        {
                            strategyNumber = (byte)reader["StrategyNumber"],
                            type = (byte)reader["StrategyTypeId"],
                            shedSetting = (byte)reader["ShedSetting"]
                        });
                }
                reader.Close();
            }
            return strategies;
        }

        /// <summary>
        /// Uses the same mapping as GetProjectLoadShedStrategy without the type filter, so rows of
        /// every type come back mixed, ordered only by strategy number.
        /// </summary>
        public static List<ProjectLoadShedStrategy> GetAllProjectLoadShedStrategies()
        {
            List<ProjectLoadShedStrategy> strategies = new List<ProjectLoadShedStrategy>();

            String stmt = @"SELECT StrategyNumber, StrategyTypeId, ShedSetting 
                             FROM ProjectLoadShedStrategy
                            ORDER BY StrategyNumber";

            using (SqlCeDataReader reader = DBMgr.GetQueryReader(stmt, new List<SqlCeParameter>()))
            {
                while ( reader.Read())
                {
                    strategies.Add(new ProjectLoadShedStrategy
                    {
                        strategyNumber = (byte)reader["StrategyNumber"],
                        type = (byte)reader["StrategyTypeId"],
                        shedSetting = (byte)reader["ShedSetting"]
                    }); 
                }
                reader.Close();
            }
            return strategies;
        }

        /// <summary>
        /// Sets the Enabled flag of the type whose id equals type. Names and values are given as
        /// two lists in the same order, so keep them aligned when adding a column.
        /// </summary>
        public static void updateLoadShedStrategyType(bool isEnabled, byte type)
        {
            string stmt = @"UPDATE LoadShedStrategyType SET Enabled = @Enabled
                             WHERE StrategyTypeId = @Type";

            List<string> prams = new List<string>() { "@Enabled", "@Type" };
            List<object> vals = new List<object>() { isEnabled, type };

            DBMgr.ExecNonQuery(stmt, prams, vals);    
        }

        /// <summary>
        /// Adds one ProjectLoadShedStrategy row; no check for an existing row is made here, so a
        /// duplicate goes to the database as is.
        /// </summary>
        public static void insertProjectLoadShedStrategy( byte strategyNumber, byte type, byte loadShedSetting )
        {
            string stmt = @"INSERT into ProjectLoadShedStrategy 
                                         (StrategyNumber, StrategyTypeId, ShedSetting)
                                        VALUES (@StrategyNumber, @StrategyTypeId, @ShedSetting)";

            List<string> prams = new List<string>() { "@StrategyNumber", "@StrategyTypeId", "@ShedSetting" };
            List<object> vals  = new List<object>() { strategyNumber, type , loadShedSetting };

            DBMgr.ExecNonQuery(stmt, prams, vals);     
        }

        /// <summary>
        /// Adds one per-relay row: the project row's three columns plus RelayId and an Enabled
        /// flag, in the same name and value order.
        /// </summary>
        public static void insertRelayLoadShedStrategy(int relayId, byte strategyNumber, byte type, byte loadShedSetting, bool enabled)
        {
            string stmt = @"INSERT into RelayLoadShedStrategy 
                                         (RelayId,StrategyNumber, StrategyTypeId, ShedSetting, Enabled)
                                  VALUES (@RelayId, @StrategyNumber, @StrategyTypeId, @ShedSetting, @Enabled)";

            List<string> prams = new List<string>() { "@RelayId", "@StrategyNumber", "@StrategyTypeId", "@ShedSetting", "@Enabled" };
            List<object> vals = new List<object>() { relayId, strategyNumber, type, loadShedSetting, enabled };

            DBMgr.ExecNonQuery(stmt, prams, vals);
        }
    }
}
