/*
 * Manages the application's SQL Server Compact databases through one shared static connection: the
 * System database at DatabaseConnectionPath + "System.sdf" and one project database per project.
 * The connection string decides which file that connection points at, and every query and command
 * helper reopens the connection when the string changes, so callers switch databases by setting
 * ConnectionString before they call. Creation and upgrade methods split embedded SQL resource
 * scripts into pieces and run each one through ExecNonQuery, then write a version row. SqlCe
 * errors are logged through GetSqlCeErrorMessages, which can also repair a corrupt file and throw.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Reflection;
using System.Data.SqlServerCe;
using System.Text.RegularExpressions;
using PCconfigToolApp.Properties;
using System.Windows.Forms;
using PCconfigToolApp.Exceptions;

namespace PCconfigToolApp.DataAccess
{
    /// <summary>
    /// Holds all state in static fields, so every caller in the process shares the same connection
    /// and the same current connection string.
    /// </summary>
    public static class DBMgr
    {
        /// <summary>
        /// Project Database creation progress changed event
        /// </summary>
        public delegate void ProjectCreationProgressChangedHandler(int percentage);
        /// <summary>
        /// Raised only while CreateProjectDatabase runs its creation script, once for each
        /// non-empty script piece, with a whole-number percentage.
        /// </summary>
        public static event ProjectCreationProgressChangedHandler ProjectCreationProgressChanged;

        #region Private Members
        /// <summary>
        /// Null means "use the System database": the ConnectionString getter rebuilds the
        /// System.sdf string from this null state, which ExecSystemDBNonQuery relies on.
        /// </summary>
        private static string connString = null;
        /// <summary>
        /// The single connection that every helper in this class reuses, replaced by connection()
        /// whenever a different connection string is requested.
        /// </summary>
        private static SqlCeConnection conn = null;
        #endregion

        /// <summary>
        /// Closes database connection if open
        /// </summary>
        public static void closeConnection()
        {
            // Only an open connection is closed and disposed, and conn is not reset to null. On
            // the next connection() call the disposed object is no longer Open, so it goes down
            // the else branch, where it is disposed again and replaced by a newly opened
            // connection.
            if (null != conn && conn.State == System.Data.ConnectionState.Open)
            {
                conn.Close();
                conn.Dispose();
            }
        }

        #region Connection Methods
        

        /// <summary>
        /// Keeps a persistent connection to the database.
        /// </summary>
        /// <returns></returns>
        private static SqlCeConnection connection(string inConnectionString)
        {
            // Returns the shared connection, opened for inConnectionString. An open connection
            // with the same string is reused as is, an open one with a different string is closed
            // and replaced, and a closed or disposed one is replaced.
            if (conn != null)
            {
                if (conn.State == System.Data.ConnectionState.Open)
                {
                    // This string comparison is what moves the shared connection between the
                    // System database and a project database when ConnectionString has been
                    // changed.
                    if (conn.ConnectionString != inConnectionString)
                    {
                        conn.Close();
                        conn.Dispose();
                        conn = new SqlCeConnection(inConnectionString);
                        conn.Open();
                    }
                }
                else
                {
                    conn.Dispose();
                    conn = new SqlCeConnection(inConnectionString);
                    conn.Open();
                }
            }
            else
            {
                conn = new SqlCeConnection(inConnectionString);
                conn.Open();
            }

            return conn;
        }

        private static SqlCeConnection getConnection()
        {
            // Uses the current ConnectionString, which may point at either the System database or
            // the current project database.
            return connection(ConnectionString);
        }

        private static SqlCeConnection getConnection(string inConnectionString)
        {
            return connection(inConnectionString);
        }

        /// <summary>
        /// Connection string to the System Database
        /// </summary>
        public static string ConnectionString
        {
            get
            {
                // Lazily falls back to the System database path. No separator is inserted, so
                // DatabaseConnectionPath has to end with its own one, e.g. "C:\Data\" gives "Data
                // Source=C:\Data\System.sdf".
                if (connString == null)
                {
                    connString = "Data Source=" + DatabaseConnectionPath + "System.sdf";
                }
                return connString;

            }
            set
            {
                // Setting null makes the next get rebuild the System database string. Any other
                // value is used exactly as given by every helper that calls getConnection().
                connString = value;
            }
        }
        /// <summary>
        /// the path up to the Database directory
        /// </summary>
        public static string DatabaseConnectionPath = null;

        #endregion Connection Methods

        #region Database Methods
        /// <summary>
        /// Create the System Database.
        /// </summary>
        public static void CreateSystemDatabase()
        {
            // Points the shared string at the System file before the engine creates it, so the
            // ExecNonQuery calls below build the tables in this new file.
            ConnectionString = "Data Source=" + DatabaseConnectionPath + "System.sdf";

            SqlCeEngine engine = new SqlCeEngine(ConnectionString);
            engine.CreateDatabase();
            engine.Dispose();

            //Create required tables using the connection string

            string[] commands = Regex.Split(Resources.CreateSystemDB, "GO");

            foreach (string command in commands)
            {
                // Regex.Split cuts the resource text at every literal "GO". Only pieces that are
                // exactly empty are skipped, and each remaining piece runs as one command in
                // order.
                if (command != System.String.Empty)
                {
                    ExecNonQuery(command, new List<string>(), new List<object>());
                }
            }
        }//CreateSystemDatabase

        /// <summary>
        /// Create a new Project Database.
        /// </summary>
        /// <param name="projectName">Project Name</param>
        public static void CreateProjectDatabase(Guid projectId, string projectName, short lumicanVersion)
        {
            try
            {
                Logger.LogMessage( System.String.Format("Creating project name: {0} id: {1}", projectName, projectId));

                // Keeps everything up to and including the last "=", dropping the current file
                // path. For example, "Data Source=C:\Data\System.sdf" becomes "Data Source=", and
                // the project path is then appended to it.
                ConnectionString = ConnectionString.Substring(0, ConnectionString.LastIndexOf("=") + 1);
                // The new file is named from the project id, a dash and the project name, placed
                // in the user's ProjectFilePath setting. From here on ConnectionString points at
                // this project database, so all later project queries go to it.
                ConnectionString += (user.Default.ProjectFilePath + projectId.ToString() + "-" + projectName + ".sdf");

                SqlCeEngine engine = new SqlCeEngine(ConnectionString);
                engine.CreateDatabase();
                engine.Dispose();

                string[] commands = Regex.Split(Resources.CreateProjectDB, "GO");

                // Track project creation progress.
                int commandCount = commands.Length + 2;
                // The denominator is the piece count plus two for the two inserts after the loop.
                // Progress is only reported inside the loop, so the last value stays below 100.
                // With 10 pieces, the denominator is 12, and after 6 executed pieces the handler
                // gets 6*100/12 = 50.
                int completedCount = 0;

                foreach (string command in commands)
                {
                    if (command != System.String.Empty)
                    {
                        ExecNonQuery(command, new List<string>(), new List<object>());
                        completedCount++;
                        if (ProjectCreationProgressChanged != null)
                        {
                            // A null check on the event is needed because raising an event with no
                            // subscribers would throw.
                            ProjectCreationProgressChanged((int)((float)completedCount * 100 / commandCount));
                        }
                    }
                }

                string sql = @"INSERT INTO Project (ProjectId, ProjectName, ControlPassword, ConfigPassword, TimeZoneId, SunRiseTime, SunSetTime, LumicanVersion, IsDstUsed) 
                                     VALUES (@projId, @projName, @controlPassword, @configPassword, @timeZoneId, @sunriseTime, @sunsetTime, @lumicanVersion, @IsDstUsed)";

                List<string> paramNames = new List<string>() {  "@projId", "@projName", "@controlPassword", "@configPassword", 
                                                                "@timeZoneId", "@sunriseTime", "@sunsetTime", "@lumicanVersion", "@IsDstUsed"};

                string controlPW = ConfigurationMgr.ComputeHash("1234", null);
                string configPW = ConfigurationMgr.ComputeHash("1234", null);
                string timeZoneId = "Pacific Standard Time";
                byte IsDstUsed = 1;
                DateTime sunriseTime = new DateTime(2001, 1, 1, 7, 51, 0);
                DateTime sunsetTime = new DateTime(2001, 1, 1, 16, 38, 0);

                List<object> paramVals = new List<object>() {projectId, projectName, controlPW, configPW, timeZoneId, 
                                                                sunriseTime, sunsetTime, lumicanVersion, IsDstUsed};
                ExecNonQuery(sql, paramNames, paramVals);


                //Populate the versions table

                sql = @"INSERT INTO DatabaseVersion (MajorVersionNumber, MinorVersionNumber, BuildVersionNumber, RevisionVersionNumber)
                              VALUES (@major, @minor, @build, @revision)";

                paramNames = new List<string>() { "@major", "@minor", "@build", "@revision" };

                // The database version row is taken from the running assembly's version, so a new
                // project is stamped with the application's version and not a schema-specific
                // number.
                Version ver = Assembly.GetExecutingAssembly().GetName().Version;
                int eeprom_revision = 0;

                // Strip out phony revision #s
                if ((ver.Revision < 9480) || (ver.Revision > 9500)) 
                {
                    // Revisions below 9480 or above 9500 are stored unchanged, and anything from
                    // 9480 to 9500 is stored as 9480. For example, 9490 gives 9480 and 9645 gives
                    // 9645. UpgradeProjectDB later compares this stored revision with its script
                    // keys.
                    eeprom_revision = ver.Revision;
                }
                else
                {
                    eeprom_revision = 9480;
                }

                // The major, minor and build parts are stored as they are. Only the revision goes
                // through the mapping above.
                paramVals = new List<object>() { ver.Major, ver.Minor, ver.Build, eeprom_revision };

                ExecNonQuery(sql, paramNames, paramVals);
            }
            catch (SqlCeException sql_ex)
            {
                // GetSqlCeErrorMessages may itself throw DatabaseCorruptedAndRepairedException
                // after a repair. Otherwise the original SqlCeException is rethrown after logging,
                // so the caller sees the creation failure.
                Logger.LogMessage(GetSqlCeErrorMessages(sql_ex));
                throw;
            }
        }//CreateProjectDatabase


        /// <summary>
        /// Get a DataReader from the Project Database by executing the specified SQL command.
        /// </summary>
        /// <param name="cmdSql">SQL to execute</param>
        /// <param name="parameters">Query parameters</param>
        public static SqlCeDataReader GetQueryReader(string sql, List<SqlCeParameter> parameters)
        {
            SqlCeCommand cmd = null;
            SqlCeDataReader reader = null;
            try
            {
                // Runs against whichever database ConnectionString currently selects. Callers in
                // this class set it first, as InitializeSystemDB does.
                cmd = new SqlCeCommand(sql, getConnection());

                foreach (SqlCeParameter param in parameters)
                {
                    cmd.Parameters.Add(param);
                }

                // The reader is returned open on the shared connection, and callers wrap it in
                // using so it gets closed. The command is disposed in finally while the reader is
                // still in use.
                reader = cmd.ExecuteReader();

            }
            catch (SqlCeException ex)
            {
                
                // A SqlCeException is logged and the method returns null. The exception is only
                // passed on if GetSqlCeErrorMessages throws its corruption exception.
                Logger.LogMessage(GetSqlCeErrorMessages(ex));
            }
            finally
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                }
            }

            return reader;
        }

        /// <summary>
        /// Get a DataReader from the System Database by executing the specified SQL command.
        /// </summary>
        /// <param name="cmdSql">SQL to execute</param>
        /// <param name="parameters">Query parameters</param>
        public static SqlCeDataReader GetSystemQueryReader(string sql, List<SqlCeParameter> parameters)
        {
            SqlCeCommand cmd = null;
            SqlCeDataReader reader = null;
            try
            {
                // Builds the System database string directly instead of reading ConnectionString.
                // The shared connection switches to the System file, and it switches back on the
                // next getConnection() call that uses a different string.
                cmd = new SqlCeCommand(sql, getConnection("Data Source=" + DatabaseConnectionPath + "System.sdf"));

                foreach (SqlCeParameter param in parameters)
                {
                    cmd.Parameters.Add(param);
                }

                reader = cmd.ExecuteReader();

            }
            catch (SqlCeException ex)
            {
                Logger.LogMessage(GetSqlCeErrorMessages(ex));
            }
            finally
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                }
            }

            return reader;
        }

        /// <summary>
        /// Execute the specified non query SQL command.
        /// </summary>
        /// <param name="cmdSql">SQL to execute</param>
        /// <param name="paramNames">Parameter names</param>
        /// <param name="paramVals">Parameter values</param>
        public static int ExecNonQuery(string sql, List<string> paramNames, List<object> paramVals)
        {
            // Stays 0 when a SqlCeException is caught, so a return of 0 can mean either no rows
            // changed or a logged failure.
            int rowsAffect = 0;
            SqlCeCommand cmd = new SqlCeCommand();
            try
            {
                //Set the command properties
                
                cmd.CommandType = System.Data.CommandType.Text;
                // Uses the current ConnectionString. This is how the creation and upgrade scripts
                // run against whichever database was selected just before.
                cmd.Connection = getConnection();
                cmd.CommandText = sql;

                //Attach the params
                for (int i = 0; i < paramNames.Count; i++)
                {
                    SqlCeParameter p = new SqlCeParameter();
                    p.ParameterName = paramNames[i];
                    // paramVals is indexed in step with paramNames, so it must hold at least as
                    // many items. A null value is sent as DBNull so the column is stored as NULL.
                    if (paramVals[i] == null)
                    {
                        p.Value = DBNull.Value;
                    }
                    else
                    {
                        p.Value = paramVals[i];
                    }
                    // Strings are trimmed at both ends before they are stored, e.g. " Lobby " is
                    // saved as "Lobby". ExecSystemDBNonQuery and ExecScalar do not do this
                    // trimming.
                    if (paramVals[i] is string) // Trim strings of whitespace
                    {
                        p.Value = paramVals[i].ToString().Trim();
                    }
                    // Guid values get an explicit UniqueIdentifier type instead of relying on the
                    // type the provider infers.
                    if (paramVals[i] is Guid)
                    {
                        p.SqlDbType = System.Data.SqlDbType.UniqueIdentifier;
                    }

                    cmd.Parameters.Add(p);
                }

                rowsAffect = cmd.ExecuteNonQuery();
            }
            catch (SqlCeException ex)
            {
                Logger.LogMessage(GetSqlCeErrorMessages(ex));
            }
            finally
            {
                cmd.Dispose();
            }

            return rowsAffect;
        }

        /// <summary>
        /// Execute the specified non query SQL command.
        /// </summary>
        /// <param name="cmdSql">SQL to execute</param>
        /// <param name="paramNames">Parameter names</param>
        /// <param name="paramVals">Parameter values</param>
        public static int ExecSystemDBNonQuery(string sql, List<string> paramNames, List<object> paramVals)
        {
            int rowsAffect = 0;
            SqlCeCommand cmd = new SqlCeCommand();
            string conString = string.Empty;

            try
            {
                //Set the command properties

                cmd.CommandType = System.Data.CommandType.Text;
                // Saves the caller's string, usually a project database, so the finally block can
                // put it back after the System database write.
                conString = ConnectionString;
                // Null makes the getter fall back to the System.sdf string, so the next line opens
                // the shared connection on the System database.
                ConnectionString = null;
                cmd.Connection = getConnection();
                cmd.CommandText = sql;

                

                //Attach the params
                for (int i = 0; i < paramNames.Count; i++)
                {
                    SqlCeParameter p = new SqlCeParameter();
                    p.ParameterName = paramNames[i];
                    if (paramVals[i] == null)
                    {
                        p.Value = DBNull.Value;
                    }
                    else
                    {
                        p.Value = paramVals[i];
                    }
                    if (paramVals[i] is Guid)
                    {
                        p.SqlDbType = System.Data.SqlDbType.UniqueIdentifier;
                    }

                    cmd.Parameters.Add(p);
                }

                rowsAffect = cmd.ExecuteNonQuery();
                
            }
            catch (SqlCeException ex)
            {
                Logger.LogMessage(GetSqlCeErrorMessages(ex));
            }
            finally
            {
                cmd.Dispose();
                // Restored in finally, so ConnectionString is reset even when the command fails.
                // The shared connection itself stays on the System file until the next
                // getConnection() call reopens it.
                ConnectionString = conString;
            }

            return rowsAffect;
        }

        /// <summary>
        /// Execute the specified scalar SQL command.
        /// </summary>
        /// <param name="cmdSql">SQL to execute</param>
        /// <param name="paramNames">Parameter names</param>
        /// <param name="paramVals">Parameter values</param>
        public static object ExecScalar(string sql, List<string> paramNames, List<object> paramVals)
        {
            object returnValue = null;
            SqlCeCommand cmd = new SqlCeCommand();
            try
            {
                //Set the command properties

                cmd.CommandType = System.Data.CommandType.Text;
                cmd.Connection = getConnection();
                cmd.CommandText = sql;

                //Attach the params
                for (int i = 0; i < paramNames.Count; i++)
                {
                    SqlCeParameter p = new SqlCeParameter();
                    p.ParameterName = paramNames[i];
                    // Values are passed unchanged, with no null-to-DBNull conversion and no
                    // trimming. IsDuplicate replaces a null with an empty string before calling
                    // this method.
                    p.Value = paramVals[i];
                    if (paramVals[i] is Guid)
                    {
                        p.SqlDbType = System.Data.SqlDbType.UniqueIdentifier;
                    }

                    cmd.Parameters.Add(p);
                }

                returnValue = cmd.ExecuteScalar();

            }
            catch (SqlCeException ex)
            {
                Logger.LogMessage(GetSqlCeErrorMessages(ex));
            }
            finally
            {
                cmd.Dispose();
            }

            return returnValue;
        }

        /// <summary>
        /// Update the System DB to the version of the application
        /// </summary>
        public static void UpgradeSystemDB( Version sysDBVersion, Version upgradeVersion )
        {
          
                Logger.LogMessage(  System.String.Format("Upgrading System DB from {0} to {1}", sysDBVersion, upgradeVersion ));

                // SortedList enumerates in ascending key order, so the upgrade scripts always run
                // from oldest to newest revision. Adding the same key twice throws.
                SortedList<int, string> upgradeScripts = new SortedList<int,string>();

               // These are the revision numbers of the V0.53 DB for lumican 1
                upgradeScripts.Add(6606, Resources.system_0_53_6606);

                // rev 9454 is the Lumican 2 DB. These are the upgrades for that DB
                upgradeScripts.Add(9454, Resources.system_0_74_9454);
                upgradeScripts.Add(9484, Resources.system_0_95_9484);

                //Iterate through the scripts and determine which one to run based on the system DB revision number
                foreach (KeyValuePair<int, string> kvp in upgradeScripts)
                {
                    // Every script whose key is above the database's revision runs, not just the
                    // newest one. For example, a database at revision 9454 runs only the 9484
                    // script, and one at 0 runs all three. The scripts go through ExecNonQuery, so
                    // ConnectionString must already point at the System database.
                    if (sysDBVersion.Revision < kvp.Key)
                    {
                        Logger.LogMessage( "running upgrade script for version revision: " + kvp.Key );

                        string[] commands = Regex.Split(kvp.Value, "GO");

                        foreach (string command in commands)
                        {
                            if (command != System.String.Empty)
                            {
                                ExecNonQuery(command, new List<string>(), new List<object>());
                            }
                        }
                    }
                }

                //Update the system DB version number to the application version number.
                string sql = @"UPDATE DatabaseVersion 
                           SET MajorVersionNumber = @major, 
                               MinorVersionNumber = @minor,
                               BuildVersionNumber = @build,
                               RevisionVersionNumber = @revision";

                List<string> paramNames = new List<string>() { "@major", "@minor", "@build", "@revision" };
                // After all scripts have run, the single version row gets the full application
                // version, including its unmapped revision.
                List<object> paramVals = new List<object>() { upgradeVersion.Major, upgradeVersion.Minor, upgradeVersion.Build, upgradeVersion.Revision};

                ExecNonQuery(sql, paramNames, paramVals);
        }//UpgradeSystemDB

        /// <summary>
        /// Update the current project DB to the version of the application
        /// </summary>
        public static void UpgradeProjectDB(Version projDBVersion, Version upgradeVersion)
        {
            Logger.LogMessage( System.String.Format("Upgrading Project DB from {0} to {1}", projDBVersion, upgradeVersion )   );

            string sql;

            // Keys are the revision each script brings the project database to. Ascending order
            // matters because each run rewrites the stored revision to its key.
            SortedList<int, string> upgradeScripts = new SortedList<int, string>();

            //Add any future upgrade scripts here
            upgradeScripts.Add(8671, Resources._8671); // this upgrade script transitions to the 9460 database. 
            upgradeScripts.Add(9460, Resources.system_2_22_9460);
            upgradeScripts.Add(9469, Resources.system_4_16_9469);
            upgradeScripts.Add(9475, Resources.system_4_17_9475);   // adding plungerMode property to 2.3 and 2.4 features 
            upgradeScripts.Add(9480, Resources.system_6_28_9480);   // changing maxCommand to command plus max command page
            upgradeScripts.Add(9482, Resources.system_6_29_9482);   // deleting 1.10 feature pattern
            upgradeScripts.Add(9484, Resources.system_6_30_9484);   // renaming ABS to Open Loop
            upgradeScripts.Add(9486, Resources.system_6_31_9486);   // arrow type
            upgradeScripts.Add(9645, Resources.system_6_32_9645);

            //Iterate through the scripts and determine which one to run based on the project DB revision number
            foreach (KeyValuePair<int, string> kvp in upgradeScripts)
            {
                int temp = projDBVersion.Revision;
                Logger.LogMessage(temp.ToString() + " < " + kvp.Key.ToString());

                // The comparison uses the revision the caller passed in, which is not re-read
                // after each script. Only keys above that starting revision are considered.
                if (projDBVersion.Revision < kvp.Key)
                {
                    // For keys up to 9480 the version is set to 2 without a query. For later keys
                    // it is read from the Project table, so the setting can change within a single
                    // upgrade.
                    if (kvp.Key <= 9480)
                    {
                        // Lumican 1 ED database only
                        PCconfigToolApp.Entities.Project.LumicanVersion = 2;
                    }
                    else
                    {
                        // starting with 9480 only have to check the project version
                        sql = @"SELECT LumicanVersion
                                       FROM Project";

                        using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>()))
                        {
                            if (reader.Read())
                            {
                                // The cast requires the column to come back as a byte. The value
                                // is kept in the static Project.LumicanVersion, where the filter
                                // below reads it.
                                PCconfigToolApp.Entities.Project.LumicanVersion = (byte)reader["LumicanVersion"];
                            }
                        }
                    }

                    // Only a LumicanVersion of 2 or 3 can pass this filter. With version 2, keys
                    // from 9481 to 9490 are skipped, and with version 3, keys from 9491 to 9500
                    // are skipped. For example, a database at 9482 with version 2 skips 9484 and
                    // 9486 and runs 9645, while with version 3 it runs all three.
                    if ((PCconfigToolApp.Entities.Project.LumicanVersion == 2 && ((kvp.Key <= 9480) || (kvp.Key > 9490))) ||
                       ((PCconfigToolApp.Entities.Project.LumicanVersion == 3 && ((kvp.Key <= 9490) || (kvp.Key > 9500)))))
                    {
                        Logger.LogMessage(System.String.Format("running upgrade script for version revision: {0}", kvp.Key));

                        string[] commands = Regex.Split(kvp.Value, "GO");

                        foreach (string command in commands)
                        {
                            if (command != System.String.Empty)
                            {
                                Logger.LogMessage(command);
                                ExecNonQuery(command, new List<string>(), new List<object>());
                            }
                        }

                        //Update the version number to the script's revision number.
                        sql = @"UPDATE DatabaseVersion 
                           SET    MajorVersionNumber = @major, 
                                  MinorVersionNumber = @minor,
                                  BuildVersionNumber = @build,
                                  RevisionVersionNumber = @revision";

                        List<string> paramNames = new List<string>() { "@major", "@minor", "@build", "@revision" };
                        // The stored revision becomes this script's key, not the application
                        // revision. The next key in the loop is still decided by the revision
                        // passed in, so a stop partway leaves the row at the last script that ran.
                        List<object> paramVals = new List<object>() { upgradeVersion.Major, upgradeVersion.Minor, upgradeVersion.Build, kvp.Key };

                        ExecNonQuery(sql, paramNames, paramVals);
                    }
                }
            }

        }//UpgradeProjectDB

        /// <summary>
        /// Build a string out of the sqlceexception exceptions and the retrieve sqlcommand
        /// </summary>
        /// <param name="ex">The open sqlceconnection</param>
        /// <returns>string containing the exception and sql command</returns>
        public static string GetSqlCeErrorMessages(SqlCeException ex)
        {
            // Builds the text from every error in the collection, writes it to the log itself, and
            // returns it. The callers in this class then log the returned text again.
            StringBuilder errorMessages = new StringBuilder();
            bool isCorruptDB = false;

            errorMessages.Append("SQLCE EXCEPTION:");

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                int hresult = ex.Errors[i].HResult;

                // Only this combination of HRESULT text and native error code marks the database
                // as corrupt. Either code alone does not.
                if (( hresult.ToString("X") == "80004005" ) && (ex.Errors[i].NativeError == 25017 ))
                {
                    isCorruptDB = true;
                    Logger.LogMessage( "Database corruption exception caught" );
                }

                errorMessages.Append( Environment.NewLine + "  Error Code: " + ex.Errors[i].HResult.ToString("X"));
                errorMessages.Append(Environment.NewLine + "  Message   : " + ex.Errors[i].Message);
                errorMessages.Append(Environment.NewLine + "  Minor Err : " + ex.Errors[i].NativeError);
                errorMessages.Append(Environment.NewLine + "  Source    : " + ex.Errors[i].Source);

                // Zero numeric parameters and empty string parameters are left out of the report.
                foreach (int j in ex.Errors[i].NumericErrorParameters)
                {
                    if (j != 0)
                    {
                        errorMessages.Append(Environment.NewLine + "  Num. Par. : " + j);
                    }
                }

                foreach (string strPar in ex.Errors[i].ErrorParameters)
                {
                    if (String.Empty != strPar)
                    {
                        errorMessages.Append(Environment.NewLine + "  Err.Par. : " + strPar);
                    }
                }
            }

            errorMessages.Append(Environment.NewLine + "  Stack trace: ");
            errorMessages.Append(Environment.NewLine + ex.StackTrace);

            Logger.LogMessage(errorMessages.ToString());

            // In the corruption case the method never returns. It reports the problem, repairs the
            // file and then throws.
            if (isCorruptDB)
            {
                MessageBox.Show(PCconfigToolApp.UI.StringResources.CommonResources.DatabaseCorrupt,
                                PCconfigToolApp.UI.StringResources.CommonResources.Error,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1);

                // The shared connection is closed first so the engine can work on the file.
                closeConnection();

                // Repairs whatever file ConnectionString points at when the error is handled,
                // which is the System database or the current project database depending on the
                // caller.
                SqlCeEngine engine = new SqlCeEngine(ConnectionString);

                // The repair discards corrupted rows instead of keeping them.
                engine.Repair(null, RepairOption.DeleteCorruptedRows);

                Logger.LogMessage( "Database repaired...prompting user to retry and shutting down app" );

                MessageBox.Show(PCconfigToolApp.UI.StringResources.CommonResources.DatabaseRepaired,
                                String.Empty,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information,
                                MessageBoxDefaultButton.Button1);

                // This exception leaves every catch block in this class that calls this method, so
                // callers of ExecNonQuery and the reader helpers receive it instead of a default
                // return value.
                throw new DatabaseCorruptedAndRepairedException();
                
            }

            return errorMessages.ToString();
        }//GetSqlCeErrorMessages

        /// <summary>
        /// Gets the first available key (gap left open by previous entities) or the next key if no gaps exists
        /// </summary>
        /// <param name="startKey">the first available key </param>
        /// <param name="sql">the sql statement to select keys</param>
        /// <param name="parameters">parameters for the query (in this case there are none)</param>
        /// <returns></returns>
        public static int GetNextKey(int startKey, string sql, List<SqlCeParameter> parameters)
        {
            // Returns startKey when the query returns no rows. If the reader comes back null from
            // a logged error, the Read call below throws instead.
            int nextKey = startKey;

            using (SqlCeDataReader reader = GetQueryReader(sql, parameters))
            {
                // The query has to return keys in ascending order for gap detection to work. For
                // example, with startKey 1 and keys 1, 2 and 4, the counter moves to 3 and the 4
                // stops the loop, so 3 is returned. With keys 1, 2 and 3, it returns 4.
                while (reader.Read())
                {
                    int key = Convert.ToInt32(reader[0]);

                    if (nextKey != key)
                    {
                        break;
                    }
                    else
                    {
                        nextKey++;
                    }
                }

                reader.Close();
            }

            return nextKey;
        }

        /// <summary>
        /// determines if there is an entry in the specified table/column with the specified value
        /// </summary>
        /// <param name="table">the table name</param>
        /// <param name="column">the column name</param>
        /// <param name="value">the value to find</param>
        /// <returns>whether or not the value exists in the specified table/column</returns>
        public static bool IsDuplicate(string table, string column, string value)
        {
            bool isDuplicate = false;

            // The table and column names are put straight into the SQL text, and only the value is
            // passed as a parameter.
            string sql = " SELECT COUNT(*) FROM " + table + " WHERE " + column + "=@value";

            // COUNT(*) comes back as an int, which the cast requires. A null value is replaced
            // with an empty string because ExecScalar does not convert null to DBNull.
            int count = (int)DBMgr.ExecScalar(sql, new List<string>() { "@value" }, new List<object>() { value ?? String.Empty });

            if (count > 0)
            {
                isDuplicate = true;
            }

            return isDuplicate;
        }



        /// <summary>
        /// checks the version numbers and upgrades the system DB accordingly
        /// </summary>
        public static void InitializeSystemDB()
        {
            int major = 0;
            int minor = 0;
            int build = 0;
            int revision = 0; ;

            //Note: we haven't set the connection string yet. Need to do a manual query
            ConnectionString = "Data Source=" + DatabaseConnectionPath + "System.sdf";

            string sql = @"SELECT MajorVersionNumber, MinorVersionNumber, BuildVersionNumber, 
                                  RevisionVersionNumber 
                           FROM   DatabaseVersion";

            // ConnectionString was just pointed at System.sdf, so this reads the System database's
            // version row. Only the first row is used.
            using (SqlCeDataReader reader = GetQueryReader(sql, new List<SqlCeParameter>()))
            {
                if (reader.Read())
                {
                    // If the table has no row, all four parts stay 0. Revision 0 is below any
                    // positive application revision, so every System upgrade script then runs.
                    major = (int)reader["MajorVersionNumber"];
                    minor = (int)reader["MinorVersionNumber"];
                    build = (int)reader["BuildVersionNumber"];
                    revision = (int)reader["RevisionVersionNumber"];
                }

                reader.Close();
            }

            Version projectVersion = new Version(major, minor, build, revision); 
            Version softwareVersion = Assembly.GetExecutingAssembly().GetName().Version;

            
            // Only the revision numbers are compared, so a change in major, minor or build alone
            // does not trigger an upgrade.
            if (projectVersion.Revision < softwareVersion.Revision)
            {
                UpgradeSystemDB(projectVersion, softwareVersion);
            }

        }//InitializeSystemDB

        #endregion Database Methods
    }
}
