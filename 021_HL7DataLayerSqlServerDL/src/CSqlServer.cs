/*
 * Reads, deletes and maintains rows in the HL7 SQL Server tables (HL7Trigger, HL7Messages,
 * HL7MessageData), runs ad hoc statements, passes smack calls on to CScheduling and CSharedData,
 * and inserts pending transactions. Most methods share the sqlPracticeConnection field: each
 * builds one SqlCommand on it, opens it, runs the command and closes it in finally, so no two of
 * these calls can hold it open at once. GetAndDeleteNonMessagesTriggers shows the required order:
 * it closes its reader and connection before it calls FindAnyExistingMessages, which reopens the
 * same connection. Errors are logged through BelriBexLogging and then either swallowed, turned
 * into a return value, or rethrown, depending on the method.
 */
using System;
using System.Text;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Collections;
using BelriBex.Common;
using static BelriBex.Common.DataSets.SharedDb;
using BelriBex.Common.Logging;
using BelriBex.Common.HL7;
using BelriBex.Common.HL7.SegmentParsers;
using BelriBex.Common.Utilities;

using System.Xml.Serialization;
using System.IO.Ports;

namespace HL7.DataLayer.SqlServerDL
{
    public partial class CSqlServer : Component, IHL7Data, IPatientDemographics, IScheduling,
        IHL7Tables, IHL7Reporting, IHL7PostBack, IHL7SyncLibraries
    {

        #region Trigger Methods

        /// <summary>
        /// This method is used to get all the triggers that are not required and
        /// delete them from the table.
        /// </summary>
        /// <param name="ID">Trigger ID</param>
        /// <param name="nIdFlag">Flags a CharID or IntID</param>
        public void GetAndDeleteNonMessagesTriggers(string ID, int nIdFlag)
        {
            string strSQL;

            ArrayList arrayList = new ArrayList();
            string tID = ID.Trim();

            // The subquery picks the newest active trigger (Status 1, TableType not 2, latest
            // CreateDt) for the key, and the outer query returns every other active trigger with
            // the same key. When no trigger matches, the subquery yields NULL, "ID != NULL" is
            // unknown in SQL, and no rows come back, so nothing is deleted.
            strSQL = "SELECT HL7Trigger.ID FROM HL7Trigger WHERE HL7Trigger.ID != " +
                        "( SELECT TOP 1 T2.ID FROM HL7Trigger T2 WHERE ";

            // nIdFlag 1 keys triggers by CharID and requires IntID = -1; any other value keys them
            // by IntID and requires CharID to be NULL or empty. The same test is repeated for the
            // outer query so both halves look at the same key.
            if (nIdFlag == 1)
                strSQL = strSQL + "T2.CharID = @CharID AND (T2.IntID = -1)";
            else
                strSQL = strSQL + "T2.IntID = @IntID AND (T2.CharID is NULL or T2.CharID = '') ";

            strSQL = strSQL + " AND T2.Status = 1 AND T2.TableType != 2 ORDER BY T2.CreateDt DESC ) ";

            if (nIdFlag == 1)
                strSQL = strSQL + "AND HL7Trigger.CharID = @CharID AND (HL7Trigger.IntID = -1) ";
            else
                strSQL = strSQL + "AND HL7Trigger.IntID = @IntID AND (HL7Trigger.CharID is NULL or HL7Trigger.CharID = '') ";

            strSQL = strSQL + "AND HL7Trigger.Status = 1 AND HL7Trigger.TableType != 2;";

            SqlCommand cmd = new SqlCommand(strSQL, sqlPracticeConnection);
            // Only the parameter the chosen branch references is added. The CharID value is
            // trimmed, but the IntID value is passed as the raw ID string.
            if (nIdFlag != 1)
                cmd.Parameters.AddWithValue("@IntID", ID);
            else
                cmd.Parameters.AddWithValue("@CharID", tID);

            SqlDataReader myReader = null;
            try
            {
                cmd.Connection.Open();

                myReader = cmd.ExecuteReader();
                while (myReader.Read())
                {
                    // The first column is read with GetString, so HL7Trigger.ID must be a
                    // character column; NULL IDs are skipped.
                    if (!myReader.IsDBNull(0))
                    {
                        string Trigger;
                        Trigger = myReader.GetString(0);
                        arrayList.Add(Trigger.Trim());
                    }
                }
            }
            catch (Exception)
            {
                // The method returns here, but the finally block still runs, so any trigger IDs
                // read before the failure are still checked and possibly deleted.
                return;
            }
            finally
            {
                if (myReader != null)
                    myReader.Close();
                // The connection is closed before the loop because FindAnyExistingMessages opens
                // the same sqlPracticeConnection, and opening an already open SqlConnection
                // throws.
                cmd.Connection.Close();
                foreach (string vTriggerID in arrayList)
                {
                    // A trigger is deleted only when no HL7Messages row references it. Example: if
                    // triggers A (newest), B and C share a key and only C has messages, then B is
                    // deleted, C is kept, and A is never returned by the query.
                    bool vValid = FindAnyExistingMessages(vTriggerID);
                    if (!vValid)
                        this.DeleteTriggerByID(vTriggerID);
                }
            }
        }

        /// <summary>
        /// This method checks to see whether or not any messages exist in
        /// the HL7Messages table with a specific trigger ID.
        /// </summary>
        /// <param name="ID">Trigger ID of the message.</param>
        /// <returns>Returns true if there are any messages associated with the trigger ID.</returns>
        public bool FindAnyExistingMessages(string ID)
        {
            // The method returns true (in use) when COUNT(*) is above zero, and also when the
            // query fails.
            bool vValid = false;
            SqlDataReader myReader = null;
            int vCount = 0;
            string strSQL;

            strSQL = "SELECT COUNT(*) FROM HL7Messages WHERE HL7Messages.TriggerID = @TriggerID";

            SqlCommand cmd = new SqlCommand(strSQL, sqlPracticeConnection);
            cmd.Parameters.AddWithValue("@TriggerID", ID.Trim());

            try
            {
                cmd.Connection.Open();

                myReader = cmd.ExecuteReader();
                while (myReader.Read())
                {
                    if (!myReader.IsDBNull(0))
                    {
                        vCount = myReader.GetInt32(0);
                    }
                }
            }
            catch (Exception)
            {
                // A failed count is treated as "messages exist", so
                // GetAndDeleteNonMessagesTriggers leaves the trigger in place instead of deleting
                // it on a database error.
                vValid = true;
            }
            finally
            {
                if (myReader != null)
                    myReader.Close();
                cmd.Connection.Close();
            }

            if (vCount > 0)
                vValid = true;

            return vValid;
        }

        /// <summary>
        /// This method deletes the trigger with a specific ID from the
        /// HL7Trigger table.
        /// </summary>
        /// <param name="ID">The trigger ID.</param>
        private void DeleteTriggerByID(string ID)
        {
            // cmd starts with no Connection, so if the code throws before it is replaced, the null
            // check in finally skips the Close.
            SqlCommand cmd = new SqlCommand();

            try
            {
                // The delete runs on a new SqlConnection built from the daTriggerByID adapter's
                // connection string, not on sqlPracticeConnection. This lets it run while the
                // caller's loop is still working with the shared connection.
                SqlConnection testConnection1 = new SqlConnection(daTriggerByID.SelectCommand.Connection.ConnectionString);
                string strSQL = null;

                strSQL = "DELETE FROM HL7Trigger WHERE HL7Trigger.ID = @ID";
                if (ApplicationSettings.appSettings().LogEvents)
                    BelriBexLogging.WriteEventLogFile("Deleting from HL7Trigger table for messages: " + strSQL);

                cmd = new SqlCommand(strSQL, testConnection1);
                cmd.Parameters.AddWithValue("@ID", ID.Trim());

                cmd.Connection.Open();
                cmd.ExecuteNonQuery();
                cmd.Connection.Close();
            }
            catch (Exception myException)
            {
                // Failures are logged and swallowed, so the caller gets no sign that a trigger
                // survived.
                BelriBexLogging.WriteErrorLogFile("Error Deleting from HL7Trigger table for: " + myException.Message + myException.StackTrace);
            }
            finally
            {
                if (cmd.Connection != null)
                    cmd.Connection.Close();
                cmd = null;
            }
        }

        #endregion  Trigger Methods

        #region Maintaince Methods

        /// <summary>
        /// Delete inbound messages from HL7MessageData and HL7Messages
        /// that have been transferred.
        /// </summary>
        public bool DeleteInboundMessages(string strMessageDataID, string strConnection)
        {
            // The result is inverted compared with the other methods: true means a database error
            // occurred, and false means both deletes ran.
            bool bDBError = false;
            string strSQL = "";

            //First delete from the HL7MessaegData table.
            try
            {
                // An empty strMessageDataID deletes every transferred inbound message for the
                // connection. A non-empty one limits the delete to that single MessageDataID. A
                // null value throws here; the throw is caught below, and the method returns true.
                if (strMessageDataID.Length == 0)
                {
                    // Both statements select only rows with Direction 1, Status 1, a non-NULL
                    // xFerDate, an empty TriggerID and a matching Connection. Values are built
                    // into SQL string literals, with each single quote doubled (O'Neil becomes
                    // O''Neil).
                    strSQL = "DELETE FROM [HL7MessageData] WHERE [HL7MessageData].ID IN " +
                                "(SELECT [MessageDataID] FROM [HL7Messages] WHERE  " +
                                    "[Direction] = 1 AND [Status] = 1 AND " +
                                    "[Connection] = '" + strConnection.Trim().Replace("'", "''") + "' AND " +
                                    "(xFerDate IS NOT NULL) AND [TriggerID] = '')";
                }
                else
                {
                    // The EXISTS clause deletes the data row only when a matching HL7Messages row
                    // still meets every filter.
                    strSQL = "DELETE FROM [HL7MessageData] WHERE [HL7MessageData].ID = '" +
                                    strMessageDataID.Trim().Replace("'", "''") + "' AND " +
                            "EXISTS (SELECT * FROM [HL7Messages] WHERE  " +
                                            "[Direction] = 1 AND [Status] = 1 AND " +
                                            "[Connection] = '" + strConnection.Trim().Replace("'", "''") + "' AND " +
                                            "(xFerDate IS NOT NULL) AND [MessageDataID] = '" + strMessageDataID.Trim().Replace("'", "''") + "' AND [TriggerID] = '')";
                }

                if (ApplicationSettings.appSettings().LogEvents)
                    BelriBexLogging.WriteEventLogFile("Deleting Inbound message from HL7MessageData table Sql: " + strSQL);
                RunNonQuery(strSQL, sqlPracticeConnection);
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error deleting Inbound message from HL7MessageData table. " + myException.Message + myException.StackTrace);

                bDBError = true;
            }

            //Now delete from the HL7Messages table.
            if (!bDBError)
            {
                // HL7MessageData is cleared first because its WHERE clause finds rows through
                // HL7Messages. Deleting the HL7Messages rows first would leave nothing to match.
                // If the first delete fails, this second delete is skipped.
                try
                {
                    if (strMessageDataID.Length == 0)
                    {
                        strSQL = "DELETE FROM [HL7Messages] WHERE [Direction] = 1 AND [Status] = 1 " +
                                            "AND (xFerDate IS NOT NULL) AND " +
                                    "[Connection] = '" + strConnection.Trim().Replace("'", "''") + "' AND [TriggerID] = ''";
                    }
                    else
                    {
                        strSQL = "DELETE FROM [HL7Messages] WHERE [Direction] = 1 AND [Status] = 1 AND " +
                            "[Connection] = '" + strConnection.Trim().Replace("'", "''") + "' AND " +
                            "(xFerDate IS NOT NULL) AND [MessageDataID] = '" + strMessageDataID.Trim().Replace("'", "''") + "' AND [TriggerID] = ''";
                    }
                    if (ApplicationSettings.appSettings().LogEvents)
                        BelriBexLogging.WriteEventLogFile("Deleting Inbound message from HL7Messages table Sql: " + strSQL);
                    RunNonQuery(strSQL, sqlPracticeConnection);
                }
                catch (Exception myException)
                {
                    BelriBexLogging.WriteErrorLogFile("Error deleting Inbound message from HL7Messages table. " + myException.Message + myException.StackTrace);

                    bDBError = true;
                }
            }

            return bDBError;
        }

        /// <summary>
        /// This method is to clean up all the triggers in the
        /// corresponding table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool CleanHL7TriggerTable()
        {
            // The method returns true or throws, never false.
            try
            {
                // TRUNCATE is tried first. A SqlException, for example when a foreign key
                // references the table or the login lacks the rights TRUNCATE needs, falls back to
                // a row-by-row DELETE.
                string strSQL = "TRUNCATE TABLE HL7Trigger";
                RunNonQuery(strSQL, sqlPracticeConnection);
                return true;
            }
            catch (SqlException)
            {
                try
                {
                    string strSQL = "DELETE FROM HL7Trigger";
                    RunNonQuery(strSQL, sqlPracticeConnection);
                    return true;
                }
                catch (Exception myException)
                {
                    BelriBexLogging.WriteErrorLogFile("Error truncating and deleting trigger table. There is something wrong with the table structure. " + myException.Message + myException.StackTrace);
                    // An exception thrown inside a catch block is not handled by the sibling catch
                    // below, so a failed DELETE is logged once here and rethrown to the caller.
                    throw;
                }
            }
            catch (Exception myException)
            {
                // This clause only receives exceptions from the TRUNCATE attempt that are not
                // SqlException.
                BelriBexLogging.WriteErrorLogFile("Error cleaning trigger table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This method is to clean up all the HL7 Messages in the
        /// corresponding table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool CleanHL7MessagesTable()
        {
            try
            {
                // The method deletes every row in HL7Messages without filtering; it returns true
                // or rethrows after logging.
                string strSQL = "DELETE FROM HL7Messages";
                RunNonQuery(strSQL, sqlPracticeConnection);
                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error cleaning Messages table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This method is to clean up all the HL7 Messages in the 
        /// corresponding table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool CleanHL7MessageDataTable()
        {
            try
            {
                // The method deletes every row in HL7MessageData, regardless of whether the
                // HL7Messages rows that reference it are still present.
                string strSQL = "DELETE FROM HL7MessageData";
                RunNonQuery(strSQL, sqlPracticeConnection);
                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error cleaning MessageData table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This method re-indexes the appropriate table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool IndexHL7TriggerTable()
        {
            try
            {
                // WelnenixVersion must parse as an int. A non-numeric value throws inside the try,
                // and is logged and rethrown. Example: "2012" takes the ALTER INDEX REORGANIZE
                // branch, while "2008" takes DBCC DBREINDEX.
                if (int.Parse(ApplicationSettings.appSettings().WelnenixVersion) > 2008)
                {
                    string strSql = "ALTER INDEX \"HL7Trigger.Primary Key - HL7 Trigger Primary Key\" ON HL7Trigger REORGANIZE;";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }
                else
                {
                    // DBCC DBREINDEX rebuilds the named primary key index with fill factor 80. The
                    // same split is used by the two index methods below.
                    string strSql = "DBCC DBREINDEX(HL7Trigger,\"HL7Trigger.Primary Key - HL7 Trigger Primary Key\",80);";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }
                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error indexing trigger table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This method re-indexes the appropriate table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool IndexHL7MessagesTable()
        {
            try
            {
                // The version test and the fill factor of 80 match IndexHL7TriggerTable; only the
                // table and index names differ.
                if (int.Parse(ApplicationSettings.appSettings().WelnenixVersion) > 2008)
                {
                    string strSql = "ALTER INDEX \"PK_HL7Messages\" ON HL7Messages REORGANIZE;";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }
                else
                {
                    string strSql = "DBCC DBREINDEX(HL7Messages,\"PK_HL7Messages\",80);";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }

                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error indexing Messages table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This method re-indexes the appropriate table.
        /// </summary>
        /// <returns>Returns true for success.</returns>
        public bool IndexHL7MessageDataTable()
        {
            try
            {
                if (int.Parse(ApplicationSettings.appSettings().WelnenixVersion) > 2008)
                {
                    string strSql = "ALTER INDEX \"PK_HL7MessageData\" ON HL7MessageData REORGANIZE;";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }
                else
                {
                    string strSql = "DBCC DBREINDEX(HL7MessageData,\"PK_HL7MessageData\",80);";
                    RunNonQuery(strSql, sqlPracticeConnection);
                }
                return true;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error indexing MessageData table. " + myException.Message + myException.StackTrace);
                throw;
            }
        }

        public void SetUpdateMessageCallBack(Utils.SetUpdateMessageEvent e)
        {
            t += e;
        }

        #endregion Maintaince Methods

        #region IHL7Data Members

        /// <summary>
        /// Run a SQL query.
        /// </summary>
        /// <param name="conn">Connection.</param>
        /// <param name="strSQL">SQL statement.</param>
        /// <param name="sharedOrPractice">shared(true) or practice.</param>
        /// <returns>If the query affected any rows.</returns>
        public bool RunScalar(CLoginInfo conn, string strSQL, bool sharedOrPractice)
        {
            // The current connection fields are saved first and put back in finally, so whatever
            // SetSharedDataConnectionString or SetPracticeConnectionString does to them lasts only
            // for this one statement.
            SqlCommand cmd = null;
            SqlConnection sqlSharedConn = sqlSharedConnection;
            SqlConnection sqlPrConn = sqlPracticeConnection;

            if (sharedOrPractice)
            {
                SetSharedDataConnectionString(conn);
                cmd = new SqlCommand(strSQL, sqlSharedConnection);
            }
            else
            {
                SetPracticeConnectionString(conn);
                cmd = new SqlCommand(strSQL, sqlPracticeConnection);
            }

            try
            {
                cmd.Connection.Open();
                // Despite the name, ExecuteNonQuery is used, so the result is the affected row
                // count. Statements that report -1, such as a SELECT, return false.
                int result = cmd.ExecuteNonQuery();
                if (result > 0)
                    return true;
                else
                    return false;
            }
            catch (Exception myException)
            {
                BelriBexLogging.WriteErrorLogFile("Error: " + myException.Message + myException.StackTrace);
                // The failure is logged with its stack trace and rethrown wrapped in
                // HL7DBException, so callers see one exception type.
                throw new HL7DBException("RunScalar", myException);
            }
            finally
            {
                // The connection is closed before the fields are restored, because cmd holds the
                // connection the Set call picked, not the restored one.
                cmd.Connection.Close();
                sqlPracticeConnection = sqlPrConn;
                sqlSharedConnection = sqlSharedConn;
            }
        }

        /// <summary>
        /// This method is used to update the appointment information.
        /// </summary>
        /// <param name="ParsedMessage">Parsed SIU message.</param>
        public void UpdateAppointment(CParsedMessage ParsedMessage)
        {
            // Parent is set to this instance right before the call is delegated to the object
            // GetSch returns. The smack methods below use the same pattern with CSharedData.
            CScheduling.GetSch().Parent = this;
            CScheduling.GetSch().UpdateAppointment(ParsedMessage);
        }

        /// <summary>
        /// Get smack settings tables;
        /// </summary>
        /// <param name="library"></param>
        /// <returns></returns>
        public HL7SmackSettingsDataTable GetSmackSettings(eLibraries library)
        {
            CSharedData.GetSharedData().Parent = this;
            return CSharedData.GetSharedData().GetSmackSettings(library);
        }

        /// <summary>
        /// Get smack value;
        /// </summary>
        /// <param name="library"></param>
        /// <returns></returns>
        public HL7SmackDataTable GetSmackValue(eLibraries library, EProducts coreProduct)
        {
            // EnableMapping is nullable. Both null and false return null instead of a table, so
            // callers must check the result.
            if (EnableMapping != null && EnableMapping == true)
            {
                CSharedData.GetSharedData().Parent = this;
                return CSharedData.GetSharedData().GetSmackValue(library, coreProduct);
            }
            return null;
        }

        /// <summary>
        /// Set smack value
        /// </summary>
        /// <param name="coreValue"></param>
        /// <param name="eMRValue"></param>
        /// <param name="library"></param>
        public void SetSmackValue(string coreValue, string eMRValue, eLibraries library)
        {
            CSharedData.GetSharedData().Parent = this;
            CSharedData.GetSharedData().SetSmackValue(coreValue, eMRValue, library);
        }

        /// <summary>
        /// Transfers a transaction to the interop data tables.
        /// </summary>
        /// <param name="PostData">CHL7PostData.</param>
        /// <returns>Returns true for success.</returns>
        public bool PostTransaction(CHL7PostData PostData)
        {
            // Variables
            StringBuilder values = new StringBuilder();
            // The checksum input is chart number, last name and HL7 ID joined without separators;
            // null parts add nothing. The result goes into the @Checksum parameter.
            string md5Msg = PostData.szChartNumber + PostData.szLastName + PostData.szHL7ID;
            string md5 = Utils.MD5EncryptMsg(md5Msg, 20);

            // Unique ID.
            values.Append("NEWID(), ");
            // Post.
            values.Append("0, ");
            // Transaction Status.
            values.Append("0, ");
            // Chart Id.
            values.Append("@ChartNumber, ");
            // Billing.
            values.Append("0, ");
            // Check for CS Mapping
            if (ConnectionType == eTargetSystem.PracticePartner && EnableMapping != null && EnableMapping != null && EnableMapping == true)
            {
                //Smac them since we need to set the Provider Values
                if (EnableMapping.Value && ApplicationSettings.appSettings().SyncLibraries)
                {
                    // The provider settings and values are cached in instance fields, and
                    // smackedValues is passed by ref so SmackLibrary can update it.
                    this.SmackSettings = CSharedData.GetSharedData().GetSmackSettings(eLibraries.Provider);
                    this.smackedValues = CSharedData.GetSharedData().GetSmackValue(eLibraries.Provider, EProducts.WELNENIX);

                    Smacker.SmackLibrary(ref PostData.szProvider, ref this.smackedValues, this.SmackSettings, EProducts.WELNENIX, forceSmack: false, fromEMRtoPM: true);
                }
            }
            // Provider.
            values.Append("@Provider, ");
            // Date From.
            values.Append("'" + Utils.SqlDTString(PostData.DateFrom) + "', ");
            // Diagnosis 1.
            values.Append("@Diagnosis1, ");
            // Diagnosis 2.
            values.Append("@Diagnosis2, ");
            // Diagnosis 3.
            values.Append("@Diagnosis3, ");
            // Diagnosis 4.
            values.Append("@Diagnosis4, ");
            // Diagnosis 5.
            values.Append("@Diagnosis5, ");
            // Tran Code.
            values.Append("@TranCode, ");
            // Mod 1.
            values.Append("@Mod1, ");
            // Mod 2.
            values.Append("@Mod2, ");
            // Mod 3.
            values.Append("@Mod3, ");
            // Mod 4.
            values.Append("@Mod4, ");
            // Units.
            values.Append("@Units, ");
            // Order.
            values.Append("@Order, ");
            // Last name.
            values.Append("@LastName, ");
            // First name.
            values.Append("@FirstName, ");
            // Birth Date.
            values.Append("'" + Utils.SqlDTString(PostData.BirthDate) + "', ");
            // SSN.
            values.Append("@SocialSecurity, ");
            // Exception.
            values.Append("0, ");
            // Created by:
            values.Append("0, ");
            // HL7 ID.
            values.Append("@HL7ID, ");
            // Error message.
            values.Append("'', ");
            // Created date.
            values.Append("'" + Utils.SqlDTString(DateTime.Now) + "', ");
            // Modified Date
            values.Append("NULL, ");
            // Viewed.
            values.Append("0,");
            // MD5 Checksum
            values.Append("@Checksum,");
            // Diagnosis 6.
            values.Append("@Diagnosis6, ");
            // Diagnosis 7.
            values.Append("@Diagnosis7, ");
            // Diagnosis 8.
            values.Append("@Diagnosis8, ");
            // Diagnosis 9.
            values.Append("@Diagnosis9, ");
            // Diagnosis 10.
            values.Append("@Diagnosis10, ");
            // Diagnosis 11.
            values.Append("@Diagnosis11, ");
            // Diagnosis 12.
            values.Append("@Diagnosis12");


            // The VALUES list and the column list must stay in the same order, one for one, across
            // all 38 columns. Inserting or moving an entry in only one list shifts every later
            // value into the wrong column.
            StringBuilder columns = new StringBuilder("INSERT INTO [Pending Transaction] ");

            columns.Append(" ([Unique ID], Post, [Transaction Status], [Chart Number], Billing, Provider,");
            columns.Append(" [Date From], [Diagnosis 1], [Diagnosis 2], [Diagnosis 3], [Diagnosis 4],");
            columns.Append(" [Diagnosis 5], [Transaction Code], [Modifier 1], [Modifier 2], [Modifier 3],");
            columns.Append(" [Modifier 4], Units, [Procedure Order], [Last Name], [First Name],");
            columns.Append(" [Birth Date], [Social Security], Exception,");
            columns.Append(" [Created By Application], [HL7 Message ID],");
            columns.Append(" [Error Message], [Created Date], [Modified Date], Viewed, [Checksum],");
            columns.Append(" [Diagnosis 6], [Diagnosis 7], [Diagnosis 8], [Diagnosis 9], [Diagnosis 10],");
            columns.Append(" [Diagnosis 11], [Diagnosis 12] )");
            columns.Append(" VALUES (" + values.ToString() + ")");

            string strSql = columns.ToString();
            SqlCommand cmd = new SqlCommand(strSql, sqlPracticeConnection);
            // A SqlParameter whose value is null counts as not supplied and makes SQL Server
            // reject the command. The modifiers, SSN and HL7 ID are therefore coalesced to an
            // empty string.
            cmd.Parameters.AddWithValue("@ChartNumber", PostData.szChartNumber);
            cmd.Parameters.AddWithValue("@Provider", PostData.szProvider);
            cmd.Parameters.AddWithValue("@Diagnosis1", PostData.szDiagnosis1);
            cmd.Parameters.AddWithValue("@Diagnosis2", PostData.szDiagnosis2);
            cmd.Parameters.AddWithValue("@Diagnosis3", PostData.szDiagnosis3);
            cmd.Parameters.AddWithValue("@Diagnosis4", PostData.szDiagnosis4);
            cmd.Parameters.AddWithValue("@Diagnosis5", PostData.szDiagnosis5);
            cmd.Parameters.AddWithValue("@TranCode", PostData.szTranCode);
            cmd.Parameters.AddWithValue("@Mod1", PostData.szMod1 ?? "");
            cmd.Parameters.AddWithValue("@Mod2", PostData.szMod2 ?? "");
            cmd.Parameters.AddWithValue("@Mod3", PostData.szMod3 ?? "");
            cmd.Parameters.AddWithValue("@Mod4", PostData.szMod4 ?? "");
            cmd.Parameters.AddWithValue("@Units", PostData.Units);
            cmd.Parameters.AddWithValue("@Order", PostData.Order);
            cmd.Parameters.AddWithValue("@LastName", PostData.szLastName);
            cmd.Parameters.AddWithValue("@FirstName", PostData.szFirstName);
            cmd.Parameters.AddWithValue("@SocialSecurity", PostData.szSocialSecurity ?? "");
            cmd.Parameters.AddWithValue("@HL7ID", PostData.szHL7ID ?? "");
            cmd.Parameters.AddWithValue("@Checksum", md5);
            // The diagnosis, chart, provider, name and transaction code values are not coalesced.
            // A null in any of them makes the insert fail, and the method then returns false.
            cmd.Parameters.AddWithValue("@Diagnosis6", PostData.szDiagnosis6);
            cmd.Parameters.AddWithValue("@Diagnosis7", PostData.szDiagnosis7);
            cmd.Parameters.AddWithValue("@Diagnosis8", PostData.szDiagnosis8);
            cmd.Parameters.AddWithValue("@Diagnosis9", PostData.szDiagnosis9);
            cmd.Parameters.AddWithValue("@Diagnosis10", PostData.szDiagnosis10);
            cmd.Parameters.AddWithValue("@Diagnosis11", PostData.szDiagnosis11);
            cmd.Parameters.AddWithValue("@Diagnosis12", PostData.szDiagnosis12);

            try
            {
                cmd.Connection.Open();
                cmd.ExecuteNonQuery();

                return true;
            }
            catch (Exception myException)
            {
                // Only the message is logged, and failure is reported as false rather than thrown,
                // unlike the public RunScalar.
                BelriBexLogging.WriteErrorLogFile("Error inserting transaction. " + myException.Message);
                return false;
            }
            finally
            {
                cmd.Connection.Close();
            }
        }

        /// <summary>
        /// This method runs a sql and returns a scaler value.
        /// </summary>
        /// <param name="StrSQL">Sql</param>
        /// <returns>Returns a bool.</returns>
        private bool RunScalar(string StrSQL)
        {
            SqlCommand cmd = new SqlCommand(StrSQL, sqlPracticeConnection);

            try
            {
                cmd.Connection.Open();
                // The first column of the first row must be an int. Example: a COUNT(*) of 3
                // returns true and 0 returns false. No rows gives null, and a NULL value gives
                // DBNull; either one makes the cast throw.
                int result = (int)cmd.ExecuteScalar();
                if (result > 0)
                    return true;
                else
                    return false;
            }
            catch (Exception myException)
            {
                // Cast and database errors are wrapped in HL7DBException without being logged
                // here.
                throw new HL7DBException("RunScalar", myException);
            }
            finally
            {
                cmd.Connection.Close();
            }
        }

        #endregion IHL7Data Members
    }
}
