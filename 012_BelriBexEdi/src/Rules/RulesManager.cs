/*
 * Runs Windows Workflow rule sets against EDI claim input, and looks up identifier sets and
 * addresses in the practice database, for a COM-visible rules manager. A caller first sets
 * Initializer. ProcessRules and GetIDSet then read that shared input, while GetLoop, GetData and
 * GetRuleAddressCollection take their input as an argument. Rule sets are loaded by name as XML,
 * deserialized with WorkflowMarkupSerializer, cached per instance, and executed over a RuleResults
 * object that the rules read and fill. For 837 transactions the results are written back into the
 * XMT text, which is parsed with the segment map from EDI_Def_837. ProcessRules and GetLoop record
 * failures as an error code and message instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Workflow.Activities.Rules;
using System.Runtime.InteropServices ;
using System.Data;
using System.Xml ;
using System.IO ;
using System.Workflow.ComponentModel.Serialization;
using BelriBex.Common ;
using BelriBex.Shared.DataAccess ;

namespace BelriBex.Edi.Rules
{
    /// <summary>
    /// ClassInterfaceType.None stops COM from generating a class interface, so COM clients reach
    /// this object through the interfaces it implements, such as IRuleManager. The ProgId and Guid
    /// are its registered COM identity.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("BelriBex.Edi.Rules.RuleManager")]
    [Guid("7412562F-2490-46ff-9E79-3CD219FA556E")]
    public class RulesManager : BelriBexComBase, IRuleManager, IBelriBexErrorable
    {
        #region declarations
        /// <summary>
        /// One serializer instance is reused for every rule set that CreateRuleSetUsingXML
        /// deserializes during this object's lifetime.
        /// </summary>
        private WorkflowMarkupSerializer serializer = new WorkflowMarkupSerializer();

        //	ERRORS
        private const int SUCCESS = 0;
        /// <summary>
        /// The error codes are negative and are stored by SetError, then read back through
        /// RuleErrorCode. ClearError resets the code to 0, which equals SUCCESS.
        /// </summary>
        private const int ERR_REQUIRED_INPUT_DATA_MISSING = -1;
        private const int ERR_UNKOWNN = -2;
        /// <summary>
        /// Set by ProcessRules and GetLoop when GetRuleSet returns null, whether the name was not
        /// found or loading it threw.
        /// </summary>
        private const int ERR_RULESET_NOT_FOUND = -3;
        /// <summary>
        /// Set when rewriting or serializing the XMT throws. In ProcessRules the earlier value of
        /// _processed_xmt_data is then left in place.
        /// </summary>
        private const int ERR_RULESET_XMT_PROCESSING = -4;
        //	variables
        private RuleInputData _rule_input_data;
        /// <summary>
        /// Holds the string form of the last RuleResults from ProcessRules. ClearResults empties it
        /// at the start of each run.
        /// </summary>
        private string _rule_results = String.Empty;
        private String _rule_err_message = String.Empty;
        private int _rule_err_code = 0;
        /// <summary>
        /// Filled from RuleResults.RuleResultsData after execution. A non-zero Count is what makes
        /// ProcessRules rewrite the XMT rather than pass it through.
        /// </summary>
        private Dictionary<string, string> _rule_results_dict = null;
        /// <summary>
        /// Holds the rule set last loaded by ProcessRules or GetIDSet_RID. GetLoop uses a local
        /// variable instead and leaves this field alone.
        /// </summary>
        private RuleSet _rule_set = null ;
        private RuleSet _rule_set_loop = null;
        private string _processed_xmt_data;
        /// <summary>
        /// Built on first read of EDI_Def_837 and kept for the rest of the instance's life.
        /// </summary>
        private Dictionary<string, double> _dict_837P = null;
        /// <summary>
        /// Maps a rule set name to its deserialized RuleSet. GetRuleSet creates it on first use, so
        /// each name is loaded at most once per instance unless loading throws.
        /// </summary>
        private Dictionary<string, RuleSet> _rule_set_cache = null;
        /// <summary>
        /// Holds the last collection fetched by GetDataFromDatabase, together with the criteria it
        /// was fetched with. GetData returns it again while the criteria match.
        /// </summary>
        private RuleIDSetCollection _current_RuleIDSetCollection;

        /// <summary>
        /// Only GetRuleSet reads this flag. When true, rule sets are read from XML files in
        /// _xml_dir_test_only instead of from the XML that RulesXMLManager returns.
        /// </summary>
        private bool bTestMode = false;
        /// <summary>
        /// CreateRuleSetUsingFile appends the rule set name and ".xml" to this folder, so the value
        /// must end with a path separator.
        /// </summary>
        private string _xml_dir_test_only = @"C:\Projects\Framework\VS2008 FrameworkCode\Rules\EDI\XMLComponent\";

        #endregion




        /// <summary>
        /// Chains to the string overload, so both constructors leave the object in the same state.
        /// </summary>
        public RulesManager()
            : this( null )
        {
        }

        /// <summary>
        /// The string argument is not read here. Only the module name used by the base class is
        /// set, and the method name is cleared.
        /// </summary>
        public RulesManager( String s )
        {
            ModuleName = "RulesManager";
            MethodName = String.Empty;
        }
        #region DATAACCESS
        // EDI Rules - Validation Lookup
        private List<RuleIDSet> GetDataForIDSet( RuleInputData rid )
        {
            // The stored procedure's parameters come from _rule_input_data, not from rid. Only
            // rid.LookupType is used, and only to pick the sort order on the non-Welnenix path.
            List<RuleIDSet> lstRID = null;
            NullableDataReader dr = GetDataReaderForIDSet( "rul_GetIDCollection_By_Type_ForEDI" );

            // The application ID picks the row mapping. Welnenix rows keep the reader's order and
            // use column names with spaces. Other applications copy rows into a table and sort it
            // by lookup type.
            if (BelriBexInitializer.GetInitializer().ApplicationID.Equals("Welnenix") )
            {
                lstRID = GetDataForIDSet_Welnenix(dr);
            }
            else
            {
                lstRID = GetDataForIDSet_Medisoft(dr, rid.LookupType);
            }
            return lstRID;
        }


        #region IDSET_WELNENIX
        /// <summary>
        /// Turns every reader row into a RuleIDSet in the order the procedure returns them. The
        /// reader is closed once all rows are read.
        /// </summary>
        private List<RuleIDSet> GetDataForIDSet_Welnenix(NullableDataReader dr)
        {
            List<RuleIDSet> lstRID = new List<RuleIDSet>();
            while (dr.Read())
            {
                RuleIDSet ris = new RuleIDSet();
                ris.ID = dr.GetInt32("ID");
                ris.Type = dr.GetInt32("ID Type");
                ris.Code = dr.GetString("Code");
                ris.Insurance = dr.GetString("Insurance Code");
                ris.InsuranceCategory = dr.GetString("Ins Category");
                ris.Facility = dr.GetString("Facility Code");
                ris.ProviderCode = dr.GetString("Provider Code");
                lstRID.Add(ris);
            }
            dr.Close();
            return lstRID;
        }
        #endregion

        #region IDSET_MEDISOFT
        /// <summary>
        /// Builds the list from a sorted copy of the reader's rows, so the list order follows
        /// GetSortOrder for the given type rather than the procedure's order.
        /// </summary>
        private List<RuleIDSet> GetDataForIDSet_Medisoft(NullableDataReader dr, int iType)
        {
            DataTable dtRuleIDSet = GetSortedDataTable(dr, iType);
            DataRowCollection rows = dtRuleIDSet.Rows;
            List<RuleIDSet> lstRID = new List<RuleIDSet>();
            RuleIDSet ris;
            foreach (DataRow row in rows)
            {
                ris = new RuleIDSet();
                // The table's columns hold text, so Convert.ToInt32 parses the stored strings back
                // into numbers. A value that is not numeric would throw FormatException here.
                ris.ID = Convert.ToInt32(row["id"]) ;
                ris.Type = Convert.ToInt32(row["id_type"]);
                ris.Code = row["code"].ToString();
                ris.Insurance = row["insurance_code"].ToString();
                ris.InsuranceCategory = row["insurance_category"].ToString();
                ris.Facility = row["facility_code"].ToString();
                ris.ProviderCode = row["provider_code"].ToString();
                // ProviderClass is filled only on this path; Welnenix rows leave it unset.
                ris.ProviderClass = row["provider_class"].ToString();
                lstRID.Add(ris);
            }
            return lstRID;
        }

        // Sort the DataTable based on RuleIDSet type
        private DataTable GetSortedDataTable(NullableDataReader dr, int iType)
        {
            // Columns added by name only take the string type, so every value, including id and
            // id_type, is stored as text and sorted as text.
            DataTable dtRuleIDSet = new DataTable();
            dtRuleIDSet.Columns.Add("id");
            dtRuleIDSet.Columns.Add("id_type");
            dtRuleIDSet.Columns.Add("code");
            dtRuleIDSet.Columns.Add("insurance_code");
            dtRuleIDSet.Columns.Add("insurance_category");
            dtRuleIDSet.Columns.Add("facility_code");
            dtRuleIDSet.Columns.Add("provider_code");
            dtRuleIDSet.Columns.Add("provider_class");
            while (dr.Read())
            {
                DataRow row = dtRuleIDSet.NewRow();
                // GetDataRow fills the row it is given and returns the same row, which is then
                // added to the table.
                row = GetDataRow(row, dr);
                dtRuleIDSet.Rows.Add(row);
            }
            // The reader is fully consumed and closed before sorting, so the sort works only on
            // the in-memory copy.
            dr.Close();
            // Setting DefaultView.Sort and then calling ToTable produces a new table whose rows
            // are in sorted order. An empty sort string keeps the order in which rows were loaded.
            dtRuleIDSet.DefaultView.Sort = GetSortOrder(iType);
            dtRuleIDSet = dtRuleIDSet.DefaultView.ToTable();

            return dtRuleIDSet;
        }

        /// <summary>
        /// Writes the header, then one line per row with each value followed by a comma, so every
        /// line ends with a trailing comma. Two blank lines follow the table.
        /// </summary>
        private void PrintTable(StreamWriter sr, DataTable dt, string sHeaderText)
        {
            sr.WriteLine(sHeaderText);

            foreach (DataRow myDataRow in dt.Rows)
            {
                for (int i = 0; i < myDataRow.ItemArray.Length; i++)
                {
                    sr.Write(myDataRow.ItemArray[i] + ",");
                }
                sr.WriteLine("");
            }
            sr.WriteLine("");
            sr.WriteLine("");
        }

        // Sort order for the DataTable based on Rule IDSet type
        private string GetSortOrder(int iType)
        {
            // For type 2, rows are ordered by insurance_code, then insurance_category, then
            // facility_code, all descending as text. An empty string sorts lowest, so under DESC
            // rows with a value come before rows where that column is empty.
            string sSortOrder = string.Empty;
            // Types 3 and 4 share one order. Type 1 adds provider_code and provider_class in front
            // of the other keys.
            if (iType == 4 || iType == 3)
                sSortOrder = "insurance_code DESC, insurance_category DESC";
            else if (iType == 2)
                sSortOrder = "insurance_code DESC, insurance_category DESC, facility_code DESC";
            else if (iType == 1)
                sSortOrder = "provider_code DESC, provider_class DESC, insurance_code DESC, insurance_category DESC, facility_code DESC";
            // Any other type returns an empty string, which leaves the table unsorted.
            return sSortOrder;
        }
        // Convert the given DataReader to DataRow to store in a collection
        private DataRow GetDataRow(DataRow row, NullableDataReader dr)
        {
            // These lower-case column names differ from the spaced names read on the Welnenix
            // path, so each path expects its own result-set shape from the same procedure.
            row["id"] = dr.GetInt32("id");
            row["id_type"] = dr.GetInt32("id_type");
            row["code"] = dr.GetString("code");
            row["insurance_code"] = dr.GetString("insurance_code");
            row["insurance_category"] = dr.GetString("insurance_category");
            row["facility_code"] = dr.GetString("facility_code");
            row["provider_code"] = dr.GetString("provider_code");
            row["provider_class"] = dr.GetString("provider_class");
            return row ;
        }
#endregion


        // Execute the IDSet stored procedure and return its data reader
        private NullableDataReader GetDataReaderForIDSet( string sSproc )
        {
            // Opens a stored-procedure command against the practice database. The six parameters
            // are all taken from the shared _rule_input_data.
            DataReaderCommand command = GetCommand(sSproc ) ;
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPString, "@edi_code", _rule_input_data.LookupCode ) ) ;
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPInt, "@idType", _rule_input_data.LookupType ) );
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPString, "@facility", _rule_input_data.Facility ) );
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPString, "@insuranceCategory", _rule_input_data.InsuranceCategory ) );
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPString, "@insurance", _rule_input_data.Insurance ) );
            command.AddParameters( command.CreateParameter( ParameterDirection.Input, BelriBexDbType.CPString, "@providerCode", _rule_input_data.Provider ) );
            command.Execute();
            // The returned reader is left open; each caller reads it to the end and closes it.
            NullableDataReader dr = new NullableDataReader(command.DataReader);
            return dr;
        }
        #endregion

        /// <summary>
        /// Loads the candidate identifier sets, runs the named rule set over them, and returns the
        /// candidate whose ID equals the rule's ID_Match. It returns null when the rule set cannot
        /// be loaded, the list is empty, no match is reported, or no candidate has the matched ID.
        /// </summary>
        private RuleIDSet GetIDSet_RID( RuleInputData rid )
        {
            String strTestResult = "" ;
            int iMatchID = -1;
            RuleIDSet setid = null;

            //Get Data From Database
            List<RuleIDSet> lstRuleIDSet  = GetDataForIDSet( rid ) ;
            //Get Rule Execution Data
            RuleResults ruleResult = new RuleResults(rid, this, lstRuleIDSet);
            //Get RuleSet
            _rule_set = GetRuleSet(rid.RulesToExecute);   
            // Rules run only when there is a rule set and at least one candidate. With no
            // candidates iMatchID stays -1.
            if( _rule_set != null  && lstRuleIDSet.Count > 0)
            {
                //Execute Rules
                RuleExecution re = new RuleExecution( new RuleValidation( ruleResult.GetType(), null ), ruleResult );
                // Execution evaluates the rules against ruleResult. Here the rules can set
                // CurrentRuleIDSet and ID_Match, which are read next.
                _rule_set.Execute( re );
                
                // ID_Match is only taken when CurrentRuleIDSet is non-null, that is, when the
                // rules selected an entry.
                if ( ruleResult.CurrentRuleIDSet != null )
                    iMatchID = ruleResult.ID_Match;

                // A linear search turns the matched ID back into its RuleIDSet object. The first
                // entry with that ID wins.
                foreach (RuleIDSet ris in lstRuleIDSet)
                {
                    if (ris.ID == iMatchID)
                    {
                        setid = ris;
                        break;
                    }
                }
            }

            return setid;
        }


        public RuleIDSet GetIDSet_Practice(RuleInputData rid)
        {
            RuleIDSet setid = null;
            rid.LookupType = (int)RuleIDSet.eType.Practice;
            setid = GetIDSet_RID(rid);
            return setid;
        }

        /// <summary>
        /// Returns true only for a Provider lookup with a match where at least one of NPI, Taxonomy
        /// or TaxID is null or empty. A null match or any other lookup type gives false.
        /// </summary>
        private bool CheckPractice ( RuleIDSet ris, RuleInputData rid )
        {
            bool bPractice = false;
            
            if (rid.LookupType == (int)RuleIDSet.eType.Provider && ris != null)
            {
                if (string.IsNullOrEmpty(ris.NPI) || String.IsNullOrEmpty(ris.Taxonomy) || String.IsNullOrEmpty(ris.TaxID))
                    bPractice = true;
            } 
            return bPractice;
        }


        /// <summary>
        /// Finds the provider's identifier set. If that set lacks NPI, Taxonomy or TaxID, it also
        /// finds a practice set. Both IDs are then passed to the detail query, which returns
        /// "name=value|" text. Initializer must be set first.
        /// </summary>
        public string GetIDSet()
        {
            string sIDSet = string.Empty;
            int iMatchID = -1;
            RuleIDSet setidPractice;

            // This first lookup uses whatever LookupType the caller left in _rule_input_data.
            RuleIDSet setid = GetIDSet_RID( _rule_input_data );

            // The practice lookup runs only when CheckPractice asks for it. Its ID stays -1 when
            // that lookup finds nothing.
            if ( CheckPractice(setid, _rule_input_data ) )
            {
                setidPractice = GetIDSet_Practice(_rule_input_data);
                if (setidPractice != null)
                    iMatchID = setidPractice.ID;
            }

            // A missing provider match is sent to the detail query as -1.
            int iProviderID = -1;
            if (setid != null)
                iProviderID = setid.ID;

            // For example, provider 12 missing an NPI and practice 5 found gives GetIDSet(12, 5).
            // Provider 12 with all three values present gives GetIDSet(12, -1).
            sIDSet = GetIDSet(iProviderID, iMatchID);
            return sIDSet ;
        }



        /// <summary>
        /// Does the same as the first half of GetIDSet_RID, but returns the detail text directly
        /// and passes -1 as the practice ID, so practice values are never requested.
        /// </summary>
        private string GetIDSet_Old()
        {
            String strTestResult = "" ;
            int iMatchID = -1;
           
            //Get Data From Database
            List<RuleIDSet> lstRuleIDSet  = GetDataForIDSet( _rule_input_data ) ;

            //Get Rule Execution Data
            RuleResults ruleResult = new RuleResults(_rule_input_data, this, lstRuleIDSet);
            //Get RuleSet
            _rule_set = GetRuleSet(_rule_input_data.RulesToExecute);   
            if( _rule_set != null  && lstRuleIDSet.Count > 0)
            {
                //Execute Rules
                RuleExecution re = new RuleExecution( new RuleValidation( ruleResult.GetType(), null ), ruleResult );
                _rule_set.Execute( re );
                
                if ( ruleResult.CurrentRuleIDSet != null )
                    iMatchID = ruleResult.ID_Match;
            }

            // The match goes in as the provider ID and -1 as the practice ID. A failed match
            // therefore sends -1 for both.
            strTestResult = GetIDSet(iMatchID, -1);

            return strTestResult;
        }

        /// <summary>
        /// Reads the first row that the detail procedure returns for a provider ID and a practice
        /// ID. Each column is written as "name=value|" plus a newline, and practice values fill in
        /// for empty provider NPI and taxonomy.
        /// </summary>
        private string GetIDSet(int iID, int iPracticeID)
        {
            string sIDSet = string.Empty;

            string sNPIPractice = string.Empty;
            string sTax_IDPractice = string.Empty;
            string sTaxIDTypePractice = string.Empty;
            string sTaxID = string.Empty;
            string sSSN = string.Empty;

            // The single-argument GetCommand is used, so this runs as a stored procedure on the
            // practice database.
            DataReaderCommand command = GetCommand("rul_GetID_ForEDI");
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPInt, "@edi_ID", iID));
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPInt, "@practice_ID", iPracticeID));
            command.Execute();
            NullableDataReader dr = new NullableDataReader(command.DataReader);

            // Only the first row is used, and the result of Read is not checked.
            // GetDataReaderValue and the per-column try turn read failures into empty strings.
            dr.Read();
            StringBuilder sb = new StringBuilder();
            // The practice and tax values are read by name before the loop, so the loop can
            // substitute them while it walks the columns in their returned order.
            sNPIPractice = GetDataReaderValue(dr, "practice_NPI");
            sTax_IDPractice = GetDataReaderValue(dr, "practice_TaxID");
            sTaxIDTypePractice = GetDataReaderValue(dr, "practice_Taxonomy");
            sTaxID = GetDataReaderValue(dr, "Tax ID");
            sSSN = GetDataReaderValue(dr, "SSN");

            for (int i = 0; i < dr.FieldCount; i++)
            {
                string myCol1Val = "";
                try
                {
                    // A column that cannot be read or turned into text becomes an empty string
                    // instead of stopping the whole output.
                    myCol1Val = dr[i].ToString();
                }
                catch (Exception) 
                { 
                    myCol1Val = string.Empty;
                }

                // Only an empty NPI or "Taxonomy Code" is replaced by the practice value. "Tax ID"
                // and "SSN" are always recomputed through the business-rule helpers, even when
                // they are already filled.
                if (dr.GetName(i) == "NPI" && myCol1Val == "")
                    myCol1Val = sNPIPractice;
                else if (dr.GetName(i) == "Taxonomy Code" && myCol1Val == "")
                    myCol1Val = sTaxIDTypePractice;
                else if (dr.GetName(i) == "Tax ID")
                    myCol1Val = Rule_GetProviderTaxID(sTaxID, sSSN, sTax_IDPractice);
                else if (dr.GetName(i) == "SSN")
                    myCol1Val = Rule_GetProviderSSN(sSSN);
                // For example, an empty NPI column with practice_NPI "P1" is written as "NPI=P1|"
                // followed by a newline. Every column, including practice_* ones, appears in the
                // output.
                sb.Append(String.Format("{0}={1}|\n", dr.GetName(i), myCol1Val));
            }
            sIDSet = sb.ToString();
            // The reader is closed only after all fields are copied, because the substitution
            // values are read from the same row.
            dr.Close();

            return sIDSet ;
        }
        // Business Rule:  Match which ever Tax ID number is present
        private string Rule_GetProviderTaxID(string sTaxID_Provider, string sSSN_Provider, string sTaxID_Practice)
        {
            string sTaxID = string.Empty;
            if (string.IsNullOrEmpty(sSSN_Provider))
            {
                if (!string.IsNullOrEmpty(sTaxID_Provider))
                    sTaxID = sTaxID_Provider;    //taxid
                else
                    sTaxID = sTaxID_Practice;    //practicetaxid
            }

            return sTaxID;
        }

        // Business Rule:  Match which ever SSN number is present
        private string Rule_GetProviderSSN(string sSSN_Provider)
        {
            // Returns the provider SSN unchanged, or an empty string when it is null or empty, so
            // the output never holds a null.
            string sSSN = string.Empty;
            if (!string.IsNullOrEmpty(sSSN_Provider))
            {
                sSSN = sSSN_Provider;    //ssn
            }

            return sSSN;
        }


        /// <summary>
        /// A column name the reader does not contain, or a value that cannot be turned into text,
        /// makes the indexer throw. The catch turns that into an empty string, so optional columns
        /// can be asked for safely.
        /// </summary>
        private string GetDataReaderValue(NullableDataReader dr, string sFieldName)
        {
            string sValue = string.Empty;
            try
            {
                sValue = dr[sFieldName].ToString();
            }
            catch (Exception)
            {
                sValue = string.Empty;
            }
            return sValue;
        }



        // *************************** PROCESS RULES *******************************************

        private RuleResults GetRuleResults_Claim_Level()
        {
            // Claim-level results use the shared Initializer input and parse the whole XMT, not
            // just loops.
            return GetRuleResults(_rule_input_data, false);
        }
        /// <summary>
        /// Loop-level results prefer the loop's own XMT text and parse it in loop-only mode.
        /// </summary>
        private RuleResults GetRuleResults_Loop_Level(RuleInputData rule_input)
        {
            if (!string.IsNullOrEmpty(rule_input.LoopRule_XMT))
            {
                // This overwrites XMT on the caller's object, so after GetLoop the input's XMT
                // holds the loop text.
                rule_input.XMT = rule_input.LoopRule_XMT;
            }
            return GetRuleResults(rule_input, true);
        }

        /// <summary>
        /// Creates the RuleResults that the rules execute against. An XMT parser is attached only
        /// when there is XMT text, so RulesXMT stays unset for input without it.
        /// </summary>
        private RuleResults GetRuleResults(RuleInputData rule_input_data, bool bProcessLoopsOnly)
        {
            RuleResults rule_result = new RuleResults(rule_input_data, this);
            if (!String.IsNullOrEmpty(rule_input_data.XMT))
            {
                // Reading EDI_Def_837 here builds the segment map on its first use.
                RulesXMT xmt_file = new RulesXMT(rule_input_data.XMT, EDI_Def_837, bProcessLoopsOnly);
                rule_result.RulesXMT = xmt_file;
            }
            return rule_result;
        }



        // Execute the RuleSet for the current input data
        public void ProcessRules()
        {
            // Clears the result string and error state before each run.
            // ProcessedRuleResultsDictionary and ProcessedXMT keep values from an earlier run
            // until this run assigns them.
            ClearResults();

            // IsValid decides whether to run. The message below names Provider, TransactionType
            // and RulesToExecute as the inputs it expects.
            if ( _rule_input_data.IsValid( ))
            {
                try
                {
                    // Results are built before the rule set is loaded, so a bad XMT throws into
                    // the outer catch and is reported as ERR_UNKOWNN.
                    RuleResults rule_result = GetRuleResults_Claim_Level();
                    // Loaded rule sets are cached by name, so repeated runs with the same
                    // RulesToExecute deserialize only once.
                    _rule_set = GetRuleSet(_rule_input_data.RulesToExecute );
            
                    if (_rule_set != null)
                    {
                        // RuleValidation binds the rules to the RuleResults type, so the
                        // conditions and actions in the XML must refer to members of that type.
                        RuleExecution re = new RuleExecution(new RuleValidation(rule_result.GetType(), null), rule_result);
                        _rule_set.Execute(re);
                        // The string form and the data dictionary are copied out right after
                        // execution, before any XMT work, so they are set even if the XMT step
                        // later fails.
                        ProcessedRuleResults = rule_result.ToString();
                        ProcessedRuleResultsDictionary = rule_result.RuleResultsData;
                        // The XMT is rewritten only for transaction type "837" with non-empty XMT.
                        // Other runs leave ProcessedXMT as it was.
                        if (_rule_input_data.TransactionType == "837" && !string.IsNullOrEmpty(_rule_input_data.XMT))
                        {
                            try
                            {
                                // With no result entries the original XMT is returned unchanged,
                                // with no parse-and-serialize round trip. With entries, UpdateXMT
                                // applies them and the parsed XMT is serialized back to text.
                                if (ProcessedRuleResultsDictionary.Count > 0)
                                {
                                    rule_result.UpdateXMT();
                                    _processed_xmt_data = rule_result.RulesXMT.ToString();
                                }
                                else
                                {
                                    _processed_xmt_data = _rule_input_data.XMT;
                                }
                            }
                            catch (Exception xmtEx)
                            {
                                String sErrMsg = String.Format("The following error occurred while processing the XMT file:\n\n{0}", xmtEx.Message);
                                // The XMT error is recorded but the rule results set above are
                                // kept, so a caller can get results together with
                                // ERR_RULESET_XMT_PROCESSING.
                                SetError(ERR_RULESET_XMT_PROCESSING, xmtEx.Message);
                            }
                        }
                    }
                    else
                    {
                        String sErrMsg = String.Format("RuleSet [{0}] not an Embedded Resource in EDIRulesXML.dll", _rule_input_data.RulesToExecute);
                        // A missing or unloadable rule set is reported here instead of thrown. Any
                        // loading exception has already been swallowed inside GetRuleSet.
                        SetError( ERR_RULESET_NOT_FOUND, sErrMsg);
                    }
                }
                catch (Exception ex)
                {
                    // Any other exception from building results or executing rules ends up here,
                    // with only its message kept.
                    SetError(ERR_UNKOWNN, ex.Message);
                }
            }
            else
            {
                String sErrMsg = "Provider, TransactionType, RulesToExecute Application are required";
                SetError(ERR_REQUIRED_INPUT_DATA_MISSING, sErrMsg);
            }
        }

        /// <summary>
        /// Resets only the result string and the error fields. Other outputs are left for the next
        /// assignment to replace.
        /// </summary>
        private void ClearResults()
        {
            _rule_results = String.Empty;
            ClearError();
        }
        /// <summary>
        /// The last call wins: a later SetError in the same run replaces an earlier code and
        /// message.
        /// </summary>
        private void SetError(int iErrcode, String sErrMsg)
        {
            _rule_err_code = iErrcode;
            _rule_err_message = sErrMsg;
        }
        private void ClearError()
        {
            _rule_err_code = 0;
            _rule_err_message = "";
        }



        /// <summary>
        /// Returns the cached collection when provider, facility, insurance and insurance category
        /// all equal those of the last fetch. Otherwise it queries the database and replaces the
        /// cache.
        /// </summary>
        public RuleIDSetCollection GetData(RuleInputData inputData)
        {
            if (HasSameSearchCriteria(inputData))
            {
                return _current_RuleIDSetCollection;
            }
            else
            {
                return GetDataFromDatabase(inputData);
            }
        }

        /// <summary>
        /// Fetches the collection with four criteria and stores both the collection and the
        /// criteria object used, which HasSameSearchCriteria compares against next time.
        /// </summary>
        private RuleIDSetCollection GetDataFromDatabase(RuleInputData inputData)
        {
            DataReaderCommand command = GetCommand("rul_GetIDCollection_ForEDI");
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@facility", inputData.Facility));
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@insuranceCategory", inputData.InsuranceCategory));
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@insurance", inputData.Insurance));
            command.AddParameters(command.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@provider", inputData.Provider ));
            command.Execute();
            NullableDataReader dr = new NullableDataReader(command.DataReader);
            // RuleIDSetCollection is given the open reader and builds itself from it.
            _current_RuleIDSetCollection = new RuleIDSetCollection(dr);
            _current_RuleIDSetCollection.InputData = inputData;   // search criteria         
            return _current_RuleIDSetCollection;
        }

        /// <summary>
        /// String == compares values, and two nulls count as equal. Before the first fetch there is
        /// nothing cached, so the result is false and the database is queried.
        /// </summary>
        private bool HasSameSearchCriteria(RuleInputData new_RuleInputData)
        {
            bool bSame = false;
            if (_current_RuleIDSetCollection != null)
            {
                RuleInputData old_RuleInputData = _current_RuleIDSetCollection.InputData;
                if (new_RuleInputData.Provider == old_RuleInputData.Provider &&
                    new_RuleInputData.Facility == old_RuleInputData.Facility &&
                    new_RuleInputData.Insurance == old_RuleInputData.Insurance &&
                    new_RuleInputData.InsuranceCategory == old_RuleInputData.InsuranceCategory)
                    bSame = true;
                else
                    bSame = false;
            }
            return bSame;
        }



        /// <summary>
        /// Nothing is released here, so the finalizer's call has no effect beyond running this
        /// empty method.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
        }
        ~RulesManager()
        {
            Dispose( false );
        }

        // SQL SERVER / BO ------------------------
        public DataReaderCommand GetCommand( string sprocName )
        {
            // A procedure name alone runs as a stored procedure on the practice database.
            return GetCommand( sprocName, BelriBexDatabaseType.PracticeDb );
        }


        /// <summary>
        /// Returns the fixed facility code "CLINIC"; no lookup is involved.
        /// </summary>
        public string GetDefaultFacility()
        {
            return "CLINIC";
        }

        /// <summary>
        /// Strips OLE DB-style keywords from a connection string before a command is built from it.
        /// A trailing semicolon is added first so the last property is terminated like the others.
        /// A null or empty string is returned as it is.
        /// </summary>
        private string GetPreparedConnectionString(string sConn)
        {
            string s = sConn;
            if (!string.IsNullOrEmpty(s))
            {
                if (!s.EndsWith(";"))
                    s += ";";

                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Provider");
                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Persist Security Info");
                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Use Procedure for Prepare");
                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Auto Translate");
                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Use Encryption for Data");
                s = DataAccessTasks.RemoveConnectionStringProperty(s, "Tag with column collation when possible");
                // Only "OLE DB Services" is removed without regard to case. The other names go
                // through the case-sensitive helper.
                s = DataAccessTasks.RemoveConnectionStringProperty_CaseInsensitive(s, "OLE DB Services") ;
            }
            return s;
        }

        /// <summary>
        /// Picks the shared or the practice connection string from the initializer, cleans it, and
        /// wraps a provider-specific command in a DataReaderCommand with the requested command
        /// type.
        /// </summary>
        public DataReaderCommand GetCommand(string sCmdText, BelriBexDatabaseType dbType, CommandType cmdType)
        {
            String sConnString = "";

            // Any database type other than SharedDb, including PracticeDb, uses the practice
            // connection string.
            if (dbType == BelriBexDatabaseType.SharedDb)
                sConnString = BelriBexInitializer.GetInitializer().SharedDBConnectionString;
            else
                sConnString = BelriBexInitializer.GetInitializer().PracticeDBConnectionString;

            sConnString = GetPreparedConnectionString(sConnString);

            sConnString = DataAccessTasks.RemoveConnectionStringProperty(sConnString, "Persist Security Info");
            IDbCommand myCmd = DataAccessTasks.CreateDbCommand(sCmdText, sConnString, BelriBexInitializer.GetInitializer().GetDatabaseProvider());
            // The command is created from the connection string, and the caller runs it through
            // Execute and reads DataReader.
            DataReaderCommand myDrCmd = new DataReaderCommand((IDbCommand)myCmd);
            myDrCmd.CommandType = cmdType;
            return myDrCmd;
        }
        public DataReaderCommand GetCommand(string sprocName, BelriBexDatabaseType dbType)
        {
            // This two-argument form fixes the command type to StoredProcedure, so raw SQL needs
            // the three-argument overload.
            return GetCommand(sprocName, dbType, CommandType.StoredProcedure);
        }

        /// <summary>
        /// An empty date string becomes a parameter with a null value. Any other string is parsed
        /// with DateTime.Parse, which throws on text it cannot parse. A null string is not equal to
        /// string.Empty, so it goes to Parse and throws.
        /// </summary>
        private IDbDataParameter GetDateParameter(DataReaderCommand drCmd, string sField, string sDate)
        {
            IDbDataParameter dbParamDate = null;
            if (sDate != string.Empty)
            {
                DateTime dtDate = DateTime.Parse(sDate);
                dbParamDate = drCmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPDateTime, sField, dtDate);
            }
            else
            {
                dbParamDate = drCmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPDateTime, sField, null);
            }
            return dbParamDate;
        }



        /// <summary>
        /// Returns one address per address type for the given provider, facility, referring
        /// physician and insurance. Null inputs are sent as empty strings.
        /// </summary>
        public Dictionary<string, RuleAddress> GetRuleAddressCollection(RuleInputData rid)
        {
            Dictionary<string, RuleAddress> dicAddress = new Dictionary<string, RuleAddress>();
            DataReaderCommand cmd = GetCommand("rul_GetAddressCollection_ForEDI");

            // clean params - null param passed from 837 cause the collection to return null
            string sFacility = (rid.Facility == null ? "" : rid.Facility);
            string sReferringPhys = (rid.ReferringPhysician == null ? "" : rid.ReferringPhysician);
            string sInsurance = (rid.Insurance == null ? "" : rid.Insurance);
            string sProviderID = (rid.Provider == null ? "" : rid.Provider);

            cmd.AddParameters(cmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@provider", sProviderID));
            cmd.AddParameters(cmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@facility", sFacility));
            cmd.AddParameters(cmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@refPhys", sReferringPhys));
            cmd.AddParameters(cmd.CreateParameter(ParameterDirection.Input, BelriBexDbType.CPString, "@insurance", sInsurance));
            cmd.Execute();
            // Each row becomes one RuleAddress, and the reader is closed after the last row.
            NullableDataReader dr = new NullableDataReader(cmd.DataReader);
            RuleAddress addr;
            while (dr.Read())
            {
                addr = CreateRuleAddress(dr);
                // The address type is the dictionary key, so two rows with the same type make
                // Dictionary.Add throw ArgumentException, and the reader is then not closed.
                dicAddress.Add(addr.Type, addr);
            }
            dr.Close();
            return dicAddress;
        }
        private RuleAddress CreateRuleAddress(NullableDataReader dr)
        {
            RuleAddress myFacilityAddress = new RuleAddress();
            // AddressType and Entity_Type are read with non-nullable getters. The name and address
            // fields use the nullable getter, so only they are allowed to be null.
            myFacilityAddress.Type = (string)dr.GetString("AddressType");
            myFacilityAddress.Practice_Name = dr.GetNullableString("Name");
            myFacilityAddress.Provider_Last_Name = dr.GetNullableString("Last_Name");
            myFacilityAddress.Provider_First_Name = dr.GetNullableString("First_Name");
            myFacilityAddress.Provider_Middle_Name = dr.GetNullableString("Middle_Name");
            myFacilityAddress.Address_1 = dr.GetNullableString("Address_1");
            myFacilityAddress.Address_2 = dr.GetNullableString("Address_2");
            myFacilityAddress.City = dr.GetNullableString("City");
            myFacilityAddress.State = dr.GetNullableString("State");
            myFacilityAddress.Zip = dr.GetNullableString("Zip");
            myFacilityAddress.Entity_Type = dr.GetInt32("Entity_Type");
            return myFacilityAddress;
        }

        /// <summary>
        /// Returns the named rule set from the per-instance cache, or loads and caches it. A null
        /// name makes ContainsKey throw before the try.
        /// </summary>
        public RuleSet GetRuleSet(string sRuleSetName)
        {
            RuleSet rs = null;
            if( _rule_set_cache == null )
                _rule_set_cache = new Dictionary<string,RuleSet>();

            if (_rule_set_cache.ContainsKey(sRuleSetName))
            {
                rs = _rule_set_cache[sRuleSetName];
            }
            else
            {
                try
                {
                    // Any exception from fetching or deserializing is swallowed and null is
                    // returned. Nothing is cached then, so the next call tries again.
                    EDIRulesXML.RulesXMLManager rulesManager = new EDIRulesXML.RulesXMLManager();
                    String sRuleSetXml = rulesManager.GetXML(sRuleSetName);
                    if (!bTestMode)
                        rs = CreateRuleSetUsingXML(sRuleSetXml);
                    else
                        rs = CreateRuleSetUsingFile(sRuleSetName);
                    // The result is cached even when it is null, for example when the XML came
                    // back empty. Later calls then return that null from the cache without trying
                    // to load again.
                    _rule_set_cache.Add(sRuleSetName, rs);
                }
                catch (Exception ) { rs = null; }
            }
            return rs;
        }



        // RULES - NEW SERIALIZATION
        public RuleSet CreateRuleSetUsingXML(string ruleSetXmlDefinition)
        {
            // Empty or null XML yields null without touching the serializer.
            if (!String.IsNullOrEmpty(ruleSetXmlDefinition))
            {
                StringReader stringReader = new StringReader(ruleSetXmlDefinition);
                XmlTextReader xmlReader = new XmlTextReader(stringReader);
                // Clearing XmlResolver stops the reader from fetching external DTDs or entities
                // referenced by the rule set XML.
                xmlReader.XmlResolver = null;
                // The as cast returns null when the markup deserializes to something other than a
                // RuleSet.
                return serializer.Deserialize(xmlReader) as RuleSet;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Reads "&lt;folder&gt;&lt;name&gt;.xml" as text and deserializes it the same way as XML
        /// from the resource source. A missing file throws, and GetRuleSet swallows that.
        /// </summary>
        private RuleSet CreateRuleSetUsingFile(string sRuleName)
        {
            String sFilePath = String.Format( @"{0}{1}.xml",  _xml_dir_test_only, sRuleName );
            StreamReader r = new StreamReader(sFilePath);
            string xmlText = r.ReadToEnd();
            r.Close();
            return this.CreateRuleSetUsingXML(xmlText);
        }

        #region IRuleManager_Member

        /// <summary>
        /// This is the shared input for ProcessRules, GetIDSet and the stored-procedure parameters.
        /// It must be set before those calls, or they fail on a null reference.
        /// </summary>
        public RuleInputData Initializer
        {
            get
            {
                return _rule_input_data;
            }
            set
            {
                _rule_input_data = value;
            }
        }

        /// <summary>
        /// ProcessRules writes this after execution, and ClearResults empties it.
        /// </summary>
        public string ProcessedRuleResults
        {
            get
            {
                return _rule_results;
            }
            set
            {
                _rule_results = value;
            }
        }

        /// <summary>
        /// This holds a reference to the RuleResultsData dictionary of the last executed
        /// RuleResults.
        /// </summary>
        public Dictionary<String, String> ProcessedRuleResultsDictionary
        {
            get
            {
                return _rule_results_dict;
            }
            set
            {
                _rule_results_dict = value;
            }
        }
        /// <summary>
        /// The error code is settable from outside, but ProcessRules and GetLoop overwrite it on
        /// their next run.
        /// </summary>
        public int RuleErrorCode
        {
            get
            {
                return _rule_err_code;
            }
            set
            {
                _rule_err_code = value;
            }
        }
        public String RuleErrorMessage
        {
            get
            {
                return _rule_err_message;
            }
            set
            {
                _rule_err_message = value;
            }
        }


        /// <summary>
        /// Read-only. It is set only on the 837 path of ProcessRules, either to the rewritten XMT
        /// or to the unchanged input XMT.
        /// </summary>
        public string ProcessedXMT
        {
            get
            {
                return _processed_xmt_data;
            }
        }


        /// <summary>
        /// Built on first read, so callers never see null. Later reads share the same instance.
        /// </summary>
        public Dictionary<string, double> EDI_Def_837
        {
            get
            {
                if (_dict_837P == null)
                    Create837Def();
                return _dict_837P;
            }
        }
        /// <summary>
        /// Each key is a loop and segment, optionally followed by '|' and a qualifier. Each key
        /// maps to a number that RulesXMT receives with the map. Dictionary.Add throws on a
        /// repeated key, so every new entry needs a unique key.
        /// </summary>
        private void Create837Def()
        {
            _dict_837P = new Dictionary<string, double>();
            _dict_837P.Add("1000A_NM1", 67);
            _dict_837P.Add("1000A_N2", 70);
            _dict_837P.Add("1000A_PER", 71);
            _dict_837P.Add("1000B_NM1", 74);
            _dict_837P.Add("1000B_N2", 76);
            _dict_837P.Add("2000A_HL", 77);
            _dict_837P.Add("2000A_PRV", 79);
            _dict_837P.Add("2000A_CUR", 81);
            _dict_837P.Add("2010AA_NM1", 84);
            _dict_837P.Add("2010AA_N2", 87);
            _dict_837P.Add("2010AA_N3", 88);
            _dict_837P.Add("2010AA_N4", 89);
            _dict_837P.Add("2010AA_REF|0B", 91.01);
            _dict_837P.Add("2010AA_REF|1A", 91.02);
            _dict_837P.Add("2010AA_REF|1B", 91.03);
            _dict_837P.Add("2010AA_REF|1C", 91.04);
            _dict_837P.Add("2010AA_REF|1D", 91.05);
            _dict_837P.Add("2010AA_REF|1G", 91.06);
            _dict_837P.Add("2010AA_REF|1H", 91.07);
            _dict_837P.Add("2010AA_REF|1J", 91.08);
            _dict_837P.Add("2010AA_REF|B3", 91.09);
            _dict_837P.Add("2010AA_REF|BQ", 91.10);
            _dict_837P.Add("2010AA_REF|EI", 91.11);
            _dict_837P.Add("2010AA_REF|FH", 91.12);
            _dict_837P.Add("2010AA_REF|G2", 91.13);
            _dict_837P.Add("2010AA_REF|G5", 91.14);
            _dict_837P.Add("2010AA_REF|LU", 91.15);
            _dict_837P.Add("2010AA_REF|SY", 91.16);
            _dict_837P.Add("2010AA_REF|U3", 91.17);
            _dict_837P.Add("2010AA_REF|X5", 91.18);
            _dict_837P.Add("2010AA_REF|06", 94.00);
            _dict_837P.Add("2010AA_REF|8U", 94.00);
            _dict_837P.Add("2010AA_REF|EM", 94.00);
            _dict_837P.Add("2010AA_REF|IJ", 94.00);
            _dict_837P.Add("2010AA_REF|RB", 94.00);
            _dict_837P.Add("2010AA_REF|ST", 94.00);
            _dict_837P.Add("2010AA_REF|TT", 94.00);
            _dict_837P.Add("2010AA_PER", 96);
            _dict_837P.Add("2010AB_NM1", 99);
            _dict_837P.Add("2010AB_N2", 102);
            _dict_837P.Add("2010AB_N3", 103);
            _dict_837P.Add("2010AB_N4", 104);
            // All 2010AB REF qualifiers share one value, while the 2010AA REF entries each have
            // their own. Keys must be unique, but values may repeat.
            _dict_837P.Add("2010AB_REF|0B", 106);
            _dict_837P.Add("2010AB_REF|1A", 106);
            _dict_837P.Add("2010AB_REF|1B", 106);
            _dict_837P.Add("2010AB_REF|1C", 106);
            _dict_837P.Add("2010AB_REF|1D", 106);
            _dict_837P.Add("2010AB_REF|1G", 106);
            _dict_837P.Add("2010AB_REF|1H", 106);
            _dict_837P.Add("2010AB_REF|1J", 106);
            _dict_837P.Add("2010AB_REF|B3", 106);
            _dict_837P.Add("2010AB_REF|BQ", 106);
            _dict_837P.Add("2010AB_REF|EI", 106);
            _dict_837P.Add("2010AB_REF|FH", 106);
            _dict_837P.Add("2010AB_REF|G2", 106);
            _dict_837P.Add("2010AB_REF|G5", 106);
            _dict_837P.Add("2010AB_REF|LU", 106);
            _dict_837P.Add("2010AB_REF|SY", 106);
            _dict_837P.Add("2010AB_REF|U3", 106);
            _dict_837P.Add("2010AB_REF|X5", 106);
            _dict_837P.Add("2000B_HL", 108);
            _dict_837P.Add("2000B_SBR", 110);
            _dict_837P.Add("2000B_PAT", 114);
            _dict_837P.Add("2010BA_NM1", 117);
            _dict_837P.Add("2010BA_N2", 120);
            _dict_837P.Add("2010BA_N3", 121);
            _dict_837P.Add("2010BA_N4", 122);
            _dict_837P.Add("2010BA_DMG", 124);
            _dict_837P.Add("2010BA_REF|1W", 126);
            _dict_837P.Add("2010BA_REF|23", 126);
            _dict_837P.Add("2010BA_REF|IG", 126);
            _dict_837P.Add("2010BA_REF|SY", 126);
            _dict_837P.Add("2010BA_REF|Y4", 128);
            _dict_837P.Add("2010BB_NM1", 130);
            _dict_837P.Add("2010BB_N2", 133);
            _dict_837P.Add("2010BB_N3", 134);
            _dict_837P.Add("2010BB_N4", 135);
            _dict_837P.Add("2010BB_REF|2U", 137);
            _dict_837P.Add("2010BB_REF|FY", 137);
            _dict_837P.Add("2010BB_REF|NF", 137);
            _dict_837P.Add("2010BB_REF|TJ", 137);
            _dict_837P.Add("2010BC_NM1", 139);
            _dict_837P.Add("2010BC_N2", 142);
            _dict_837P.Add("2010BC_N3", 143);
            _dict_837P.Add("2010BC_N4", 144);
            _dict_837P.Add("2010BD_NM1", 146);
            _dict_837P.Add("2010BD_N2", 149);
            _dict_837P.Add("2010BD_N4", 150);
            _dict_837P.Add("2000C_HL", 152);
            _dict_837P.Add("2000C_PAT", 154);
            _dict_837P.Add("2010CA_NM1", 157);
            _dict_837P.Add("2010CA_N2", 160);
            _dict_837P.Add("2010CA_N3", 161);
            _dict_837P.Add("2010CA_N4", 162);
            _dict_837P.Add("2010CA_DMG", 164);
            _dict_837P.Add("2010CA_REF|1W", 166);
            _dict_837P.Add("2010CA_REF|23", 166);
            _dict_837P.Add("2010CA_REF|IG", 166);
            _dict_837P.Add("2010CA_REF|SY", 166);
            _dict_837P.Add("2010CA_REF|Y4", 168);
            _dict_837P.Add("2300_CLM", 170);
            _dict_837P.Add("2300_DTP|938", 180);
            _dict_837P.Add("2300_DTP|454", 182);
            _dict_837P.Add("2300_DTP|330", 184);
            _dict_837P.Add("2300_DTP|304", 186);
            _dict_837P.Add("2300_DTP|431", 188);
            _dict_837P.Add("2300_DTP|453", 190);
            _dict_837P.Add("2300_DTP|438", 192);
            _dict_837P.Add("2300_DTP|439", 194);
            _dict_837P.Add("2300_DTP|484", 196);
            _dict_837P.Add("2300_DTP|455", 197);
            _dict_837P.Add("2300_DTP|ABC", 199);
            _dict_837P.Add("2300_DTP|471", 200);
            _dict_837P.Add("2300_DTP|360", 201);
            _dict_837P.Add("2300_DTP|361", 203);
            _dict_837P.Add("2300_DTP|297", 205);
            _dict_837P.Add("2300_DTP|296", 206);
            _dict_837P.Add("2300_DTP|435", 208);
            _dict_837P.Add("2300_DTP|096", 210);
            _dict_837P.Add("2300_DTP|090", 212);
            _dict_837P.Add("2300_DTP|091", 212);
            _dict_837P.Add("2300_PWK", 214);
            _dict_837P.Add("2300_CN1", 217);
            _dict_837P.Add("2300_AMT|MA", 219);
            _dict_837P.Add("2300_AMT|F5", 220);
            _dict_837P.Add("2300_AMT|NE", 221);
            _dict_837P.Add("2300_REF|4N", 222);
            _dict_837P.Add("2300_REF|F5", 224);
            _dict_837P.Add("2300_REF|EW", 226);
            _dict_837P.Add("2300_REF|9F", 227);
            _dict_837P.Add("2300_REF|G1", 227);
            _dict_837P.Add("2300_REF|F8", 229);
            _dict_837P.Add("2300_REF|X4", 231);
            _dict_837P.Add("2300_REF|9A", 233);
            _dict_837P.Add("2300_REF|9C", 235);
            _dict_837P.Add("2300_REF|LX", 236);
            _dict_837P.Add("2300_REF|D9", 238);
            _dict_837P.Add("2300_REF|1S", 240);
            _dict_837P.Add("2300_REF|EA", 241);
            _dict_837P.Add("2300_REF|P4", 242);
            _dict_837P.Add("2300_K3", 244);
            _dict_837P.Add("2300_NTE", 246);
            _dict_837P.Add("2300_CR1", 248);
            _dict_837P.Add("2300_CR2", 251);
            _dict_837P.Add("2300_CRC|01", 257);
            _dict_837P.Add("2300_CRC|02", 260);
            _dict_837P.Add("2300_CRC|03", 263);
            _dict_837P.Add("2300_HI", 265);
            _dict_837P.Add("2300_HCP", 271);
            _dict_837P.Add("2305_CR7", 276);
            _dict_837P.Add("2305_HSD", 278);
            _dict_837P.Add("2310A_NM1", 282);
            _dict_837P.Add("2310A_PRV", 285);
            _dict_837P.Add("2310A_N2", 287);
            _dict_837P.Add("2310A_REF|0B", 288.01);
            _dict_837P.Add("2310A_REF|1B", 288.01);
            _dict_837P.Add("2310A_REF|1C", 288.01);
            _dict_837P.Add("2310A_REF|1D", 288.01);
            _dict_837P.Add("2310A_REF|1G", 288.01);
            _dict_837P.Add("2310A_REF|1H", 288.01);
            _dict_837P.Add("2310A_REF|EI", 288.01);
            _dict_837P.Add("2310A_REF|G2", 288.01);
            _dict_837P.Add("2310A_REF|LU", 288.01);
            _dict_837P.Add("2310A_REF|N5", 288.01);
            _dict_837P.Add("2310A_REF|SY", 288.01);
            _dict_837P.Add("2310A_REF|X5", 288.01);
            _dict_837P.Add("2310B_NM1", 290);
            _dict_837P.Add("2310B_PRV", 293);
            _dict_837P.Add("2310B_N2", 295);
            _dict_837P.Add("2310B_REF|0B", 296.01);
            _dict_837P.Add("2310B_REF|1B", 296.02);
            _dict_837P.Add("2310B_REF|1C", 296.03);
            _dict_837P.Add("2310B_REF|1D", 296.04);
            _dict_837P.Add("2310B_REF|1G", 296.05);
            _dict_837P.Add("2310B_REF|1H", 296.06);
            _dict_837P.Add("2310B_REF|EI", 296.07);
            _dict_837P.Add("2310B_REF|G2", 296.08);
            _dict_837P.Add("2310B_REF|LU", 296.09);
            _dict_837P.Add("2310B_REF|N5", 296.10);
            _dict_837P.Add("2310B_REF|SY", 296.11);
            _dict_837P.Add("2310B_REF|X5", 296.12);
            _dict_837P.Add("2310C_NM1", 298);
            _dict_837P.Add("2310C_REF|0B", 301.01);
            _dict_837P.Add("2310C_REF|1A", 301.02);
            _dict_837P.Add("2310C_REF|1B", 301.03);
            _dict_837P.Add("2310C_REF|1C", 301.04);
            _dict_837P.Add("2310C_REF|1D", 301.05);
            _dict_837P.Add("2310C_REF|1G", 301.06);
            _dict_837P.Add("2310C_REF|1H", 301.07);
            _dict_837P.Add("2310C_REF|EI", 301.08);
            _dict_837P.Add("2310C_REF|G2", 301.09);
            _dict_837P.Add("2310C_REF|LU", 301.10);
            _dict_837P.Add("2310C_REF|N5", 301.11);
            _dict_837P.Add("2310C_REF|SY", 301.12);
            _dict_837P.Add("2310C_REF|U3", 301.13);
            _dict_837P.Add("2310C_REF|X5", 301.14);
            // Keys need not be segment qualifiers: names such as Legacy1 are stored and looked up
            // as plain text like any other key.
            _dict_837P.Add("2310C_REF|Legacy1", 301.15);
            _dict_837P.Add("2310C_REF|Legacy2", 301.16);
            _dict_837P.Add("2310D_NM1", 303);
            _dict_837P.Add("2310D_N2", 306);
            _dict_837P.Add("2310D_N3", 307);
            _dict_837P.Add("2310D_N4", 308);
            _dict_837P.Add("2310D_REF", 310);
            _dict_837P.Add("2310E_NM1", 312);
            _dict_837P.Add("2310E_N2", 315);
            _dict_837P.Add("2310E_REF", 316);
            _dict_837P.Add("2320_SBR", 318);
            _dict_837P.Add("2320_CAS", 323);
            _dict_837P.Add("2320_AMT|D", 332);
            _dict_837P.Add("2320_AMT|AAE", 333);
            _dict_837P.Add("2320_AMT|B6", 334);
            _dict_837P.Add("2320_AMT|F2", 335);
            _dict_837P.Add("2320_AMT|AU", 336);
            _dict_837P.Add("2320_AMT|D8", 337);
            _dict_837P.Add("2320_AMT|DY", 338);
            _dict_837P.Add("2320_AMT|F5", 339);
            _dict_837P.Add("2320_AMT|T", 340);
            _dict_837P.Add("2320_AMT|T2", 341);
            _dict_837P.Add("2320_DMG", 342);
            _dict_837P.Add("2320_OI", 344);
            _dict_837P.Add("2320_MOA", 347);
            _dict_837P.Add("2330A_NM1", 350);
            _dict_837P.Add("2330A_N2", 353);
            _dict_837P.Add("2330A_N3", 354);
            _dict_837P.Add("2330A_N4", 355);
            _dict_837P.Add("2330A_REF", 357);
            _dict_837P.Add("2330B_NM1", 359);
            _dict_837P.Add("2330B_N2", 362);
            _dict_837P.Add("2330B_PER", 363);
            _dict_837P.Add("2330B_DTP", 366);
            _dict_837P.Add("2330B_REF|01", 368);
            _dict_837P.Add("2330B_REF|02", 370);
            _dict_837P.Add("2330B_REF|03", 372);
            _dict_837P.Add("2330C_NM1", 374);
            _dict_837P.Add("2330C_REF", 376);
            _dict_837P.Add("2330D_NM1", 378);
            _dict_837P.Add("2330D_REF", 380);
            _dict_837P.Add("2330E_NM1", 382);
            _dict_837P.Add("2330E_REF", 384);
            _dict_837P.Add("2330F_NM1", 386);
            _dict_837P.Add("2330F_REF", 388);
            _dict_837P.Add("2330G_NM1", 390);
            _dict_837P.Add("2330G_REF", 392);
            _dict_837P.Add("2330H_NM1", 394);
            _dict_837P.Add("2330H_REF", 396);
            _dict_837P.Add("2400_LX", 398);
            _dict_837P.Add("2400_SV1", 400);
            _dict_837P.Add("2400_SV4", 408);
            _dict_837P.Add("2400_PWK", 410);
            _dict_837P.Add("2400_CR1", 412);
            _dict_837P.Add("2400_CR2", 415);
            _dict_837P.Add("2400_CR3", 421);
            _dict_837P.Add("2400_CR5", 423);
            _dict_837P.Add("2400_CRC|07", 427);
            _dict_837P.Add("2400_CRC|70", 430);
            _dict_837P.Add("2400_CRC|09", 433);
            _dict_837P.Add("2400_CRC|11", 433);
            _dict_837P.Add("2400_DTP|472", 435);
            _dict_837P.Add("2400_DTP|607", 437);
            _dict_837P.Add("2400_DTP|330", 439);
            _dict_837P.Add("2400_DTP|463", 440);
            _dict_837P.Add("2400_DTP|461", 442);
            _dict_837P.Add("2400_DTP|938", 444);
            _dict_837P.Add("2400_DTP|304", 445);
            _dict_837P.Add("2400_DTP|738", 447);
            _dict_837P.Add("2400_DTP|739", 447);
            _dict_837P.Add("2400_DTP|119", 449);
            _dict_837P.Add("2400_DTP|480", 449);
            _dict_837P.Add("2400_DTP|011", 451);
            _dict_837P.Add("2400_DTP|431", 452);
            _dict_837P.Add("2400_DTP|455", 454);
            _dict_837P.Add("2400_DTP|453", 456);
            _dict_837P.Add("2400_DTP|454", 458);
            _dict_837P.Add("2400_DTP|438", 460);
            _dict_837P.Add("2400_QTY", 462);
            _dict_837P.Add("2400_MEA", 464);
            _dict_837P.Add("2400_CN1", 466);
            _dict_837P.Add("2400_REF|9B", 468);
            _dict_837P.Add("2400_REF|9D", 469);
            _dict_837P.Add("2400_REF|9F", 470);
            _dict_837P.Add("2400_REF|G1", 470);
            _dict_837P.Add("2400_REF|6R", 472);
            _dict_837P.Add("2400_REF|EW", 474);
            _dict_837P.Add("2400_REF|X4", 475);
            _dict_837P.Add("2400_REF|F4", 477);
            _dict_837P.Add("2400_REF|BT", 478);
            _dict_837P.Add("2400_REF|1S", 479);
            _dict_837P.Add("2400_REF|TP", 480);
            _dict_837P.Add("2400_REF|OZ", 482);
            _dict_837P.Add("2400_REF|VP", 482);
            _dict_837P.Add("2400_AMT|T", 484);
            _dict_837P.Add("2400_AMT|AAE", 485);
            _dict_837P.Add("2400_AMT|F4", 486);
            _dict_837P.Add("2400_K3", 487);
            _dict_837P.Add("2400_NTE", 488);
            _dict_837P.Add("2400_PS1", 489);
            _dict_837P.Add("2400_HSD", 491);
            _dict_837P.Add("2400_HCP", 495);
            _dict_837P.Add("2420A_NM1", 501);
            _dict_837P.Add("2420A_PRV", 504);
            _dict_837P.Add("2420A_N2", 506);
            _dict_837P.Add("2420A_REF|0B", 507.01);
            _dict_837P.Add("2420A_REF|1B", 507.02);
            _dict_837P.Add("2420A_REF|1C", 507.03);
            _dict_837P.Add("2420A_REF|1D", 507.04);
            _dict_837P.Add("2420A_REF|1G", 507.05);
            _dict_837P.Add("2420A_REF|1H", 507.06);
            _dict_837P.Add("2420A_REF|EI", 507.07);
            _dict_837P.Add("2420A_REF|G2", 507.08);
            _dict_837P.Add("2420A_REF|LU", 507.09);
            _dict_837P.Add("2420A_REF|N5", 507.10);
            _dict_837P.Add("2420A_REF|SY", 507.11);
            _dict_837P.Add("2420A_REF|X5", 507.12);
            _dict_837P.Add("2420A_REF|Legacy1", 507.13);
            _dict_837P.Add("2420A_REF|Legacy2", 507.14);
            _dict_837P.Add("2420A_REF|Legacy3", 507.15);
            _dict_837P.Add("2420B_NM1", 509);
            _dict_837P.Add("2420B_REF|0B", 512.01);
            _dict_837P.Add("2420B_REF|1A", 512.02);
            _dict_837P.Add("2420B_REF|1B", 512.03);
            _dict_837P.Add("2420B_REF|1C", 512.04);
            _dict_837P.Add("2420B_REF|1D", 512.05);
            _dict_837P.Add("2420B_REF|1G", 512.06);
            _dict_837P.Add("2420B_REF|1H", 512.07);
            _dict_837P.Add("2420B_REF|EI", 512.08);
            _dict_837P.Add("2420B_REF|G2", 512.09);
            _dict_837P.Add("2420B_REF|LU", 512.10);
            _dict_837P.Add("2420B_REF|N5", 512.11);
            _dict_837P.Add("2420B_REF|SY", 512.12);
            _dict_837P.Add("2420B_REF|U3", 512.13);
            _dict_837P.Add("2420B_REF|X5", 512.14);
            _dict_837P.Add("2420B_REF|Legacy1", 512.15);
            _dict_837P.Add("2420B_REF|Legacy2", 512.16);
            _dict_837P.Add("2420C_NM1", 514);
            _dict_837P.Add("2420C_N2", 517);
            _dict_837P.Add("2420C_N3", 518);
            _dict_837P.Add("2420C_N4", 519);
            _dict_837P.Add("2420C_REF", 521);
            _dict_837P.Add("2420D_NM1", 523);
            _dict_837P.Add("2420D_N2", 526);
            _dict_837P.Add("2420D_REF", 527);
            _dict_837P.Add("2420E_NM1", 529);
            _dict_837P.Add("2420E_N2", 532);
            _dict_837P.Add("2420E_N3", 533);
            _dict_837P.Add("2420E_N4", 534);
            _dict_837P.Add("2420E_REF|0B", 536.01);
            _dict_837P.Add("2420E_REF|1A", 536.02);
            _dict_837P.Add("2420E_REF|1B", 536.03);
            _dict_837P.Add("2420E_REF|1C", 536.04);
            _dict_837P.Add("2420E_REF|1D", 536.05);
            _dict_837P.Add("2420E_REF|1G", 536.06);
            _dict_837P.Add("2420E_REF|1H", 536.07);
            _dict_837P.Add("2420E_REF|EI", 536.08);
            _dict_837P.Add("2420E_REF|G2", 536.09);
            _dict_837P.Add("2420E_REF|LU", 536.10);
            _dict_837P.Add("2420E_REF|N5", 536.11);
            _dict_837P.Add("2420E_REF|SY", 536.12);
            _dict_837P.Add("2420E_REF|U3", 536.13);
            _dict_837P.Add("2420E_REF|X5", 536.14);
            _dict_837P.Add("2420E_REF|Legacy1", 536.15);
            _dict_837P.Add("2420E_REF|Legacy2", 536.16);
            _dict_837P.Add("2420E_PER", 538);
            _dict_837P.Add("2420F_NM1", 541);
            _dict_837P.Add("2420F_PRV", 544);
            _dict_837P.Add("2420F_N2", 546);
            _dict_837P.Add("2420F_REF", 547);
            _dict_837P.Add("2420G_NM1", 549);
            _dict_837P.Add("2420G_REF", 552);
            _dict_837P.Add("2430_SVD", 554);
            _dict_837P.Add("2430_CAS", 558);
            _dict_837P.Add("2430_DTP", 566);
            _dict_837P.Add("2440_LQ", 567);
            _dict_837P.Add("2440_FRM", 569);
            // The last entries have no loop prefix, so lookups for them must use exactly "SE",
            // "Group Ftr_GE" and "Control Ftr_IEA".
            _dict_837P.Add("SE", 572);
            _dict_837P.Add("Group Ftr_GE", 600);
            _dict_837P.Add("Control Ftr_IEA", 601);


        }

        /// <summary>
        /// Runs the named rule set on one loop's XMT and returns the rewritten loop text. The
        /// input's LoopRule_XMT is returned unchanged when the loop is skipped, no rule set is
        /// found, or an error occurs.
        /// </summary>
        public string GetLoop(RuleInputData inputData)
        {
            // The default return is the loop text as given, so every early exit hands back the
            // caller's own text.
            string strLoop = inputData.LoopRule_XMT;
            // Loops named "CLAIM" are skipped and returned unchanged.
            if (CheckForRules(inputData))
            {
                try
                {
                    // This can write Provider into the input's ReferringPhysician before the
                    // results are built, so rules see the filled value.
                    inputData = CheckReferringPhys(inputData);

                    //Get Rule Execution Data
                    RuleResults ruleResult = GetRuleResults_Loop_Level(inputData);
                    //Get RuleSet
                    RuleSet ruleSet = null ;
                    // GetLoop shares the rule set cache with ProcessRules but stores the rule set
                    // in a local, leaving _rule_set alone.
                    ruleSet = GetRuleSet(inputData.RulesToExecute);
                    if (ruleSet != null)
                    {
                        //Execute Rules
                        RuleExecution re = new RuleExecution(new RuleValidation(ruleResult.GetType(), null), ruleResult);
                        ruleSet.Execute(re);
                        // GetRuleResults_Loop_Level copied LoopRule_XMT into XMT, so whenever this
                        // condition holds, RulesXMT was built and can be serialized.
                        if (inputData.TransactionType == "837" && !string.IsNullOrEmpty(inputData.LoopRule_XMT))
                        {
                            try
                            {
                                if (ruleResult.RuleResultsData.Count > 0)
                                {
                                    ruleResult.UpdateXMT();
                                }
                                // The loop is serialized again even when the rules produced no
                                // entries, so the returned text is the parser's output rather than
                                // the exact input. ProcessRules instead returns the input
                                // unchanged in that case.
                                strLoop = ruleResult.RulesXMT.ToString();
                            }
                            catch (Exception xmtEx)
                            {
                                String sErrMsg = String.Format("The following error occurred while processing the XMT file:\n\n{0}", xmtEx.Message);
                                SetError(ERR_RULESET_XMT_PROCESSING, xmtEx.Message);
                            }
                        }
                    }
                    else
                    {
                        String sErrMsg = String.Format("RuleSet [{0}] not an Embedded Resource in EDIRulesXML.dll", inputData.RulesToExecute);
                        SetError(ERR_RULESET_NOT_FOUND, sErrMsg);
                    }
                }
                catch (Exception ex)
                {
                    SetError(ERR_UNKOWNN, ex.Message);
                }
            }
            return strLoop;
        }

        #endregion

        /// <summary>
        /// Only the exact, case-sensitive name "CLAIM" stops processing. Every other name,
        /// including null, is processed.
        /// </summary>
        private bool CheckForRules(RuleInputData inputData)
        {
            bool bOkToProcess = true;
            if (inputData.LoopRule_Name == "CLAIM")
            {
                bOkToProcess = false;
            }
            return bOkToProcess;
        }

        /// <summary>
        /// Only for the RP entity type, an empty ReferringPhysician is filled with the Provider
        /// value. The same object is changed and returned.
        /// </summary>
        private RuleInputData CheckReferringPhys(RuleInputData inputData)
        {
            if (inputData.LoopRule_Entity_Type == (int)RuleAddress.eEntityType.RP )
            {
                if (string.IsNullOrEmpty(inputData.ReferringPhysician))
                {
                    inputData.ReferringPhysician = inputData.Provider;
                }
            }
            return inputData;
        }
    }
}
