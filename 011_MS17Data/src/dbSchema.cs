using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using ActiveDatabaseSoftware.ActiveQueryBuilder;
using PMSData;
using System.Text.RegularExpressions;

namespace MS17Data
{
    /// <summary>
    /// Supplies the claim export layout through IdbSchema: the band list, the queries and filters
    /// behind each band's tables, and the column list of any query read from the practice database.
    /// </summary>
    public class dbSchema : IdbSchema
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public dbSchema()
        {
        }

        /// <summary>
        /// Builds a new dictionary of band names on every call, so callers may change the result
        /// without affecting later calls. Dictionary.Add throws ArgumentException on a repeated
        /// key, so every band key here must be distinct. Enumeration order of a Dictionary is not
        /// part of its contract, so a caller that needs the bands in a fixed sequence has to sort
        /// them itself.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Dictionary<String, String> GetBands()
        {
            Dictionary<String, String> bands = new Dictionary<String, String>();
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(0), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(36), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(42));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(72), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(78));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(108), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(114));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(130), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(136));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(150), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(156));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(176), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(182));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(204), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(210));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(230), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(236));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(254), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(260));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(278), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(284));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(298), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(304));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(322), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(328));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(342), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(348));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(358), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(364));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(382), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(388));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(406), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(412));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(430), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(436));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(454), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(460));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(478), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(484));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(502), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(508));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(526), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(532));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(550), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(556));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(588), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(594));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(626), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(632));
            bands.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(664), ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(670));
            return bands;
        }

        /// <summary>
        /// Returns the tables that feed one band, keyed by table name. Each value is a four-item
        /// array in a fixed order: the select query from resources, two literal strings, and the
        /// matching WHERE filter from resources. Every entry keeps that order, so a new entry must
        /// list its items the same way. An unknown band name, a null name, or any of the first
        /// three names tested yields an empty dictionary rather than an error.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Dictionary<String, String[]> GetTables(String bandName)
        {
            Dictionary<String, String[]> tables = new Dictionary<String, String[]>();
            // A null band name becomes an empty string so the comparisons below never have to
            // handle null, and it then falls through to the empty result.
            String key = bandName ?? "";
            // These three bands deliberately get no tables. Their branch is left empty so they
            // return the empty dictionary, the same result as an unrecognised name.
            if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(702) ||
                key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(708) ||
                key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(714))
            {
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(720))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPractice,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(726),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(740),
                    MS17Data.My.Resources.Resources.WHEREPractice
                };
                // Within one band, Add throws on a repeated key, so each table name in a branch
                // must be unique. The same name may appear again in a different band, because each
                // call builds its own dictionary.
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(784), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLBillingService,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(804),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(818),
                    MS17Data.My.Resources.Resources.WHEREBillingService
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(876), order2);
                var order3 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLReceiver,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(908),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(924),
                    MS17Data.My.Resources.Resources.WHEREReceiver
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(968), order3);
                var order4 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLTransactionSet,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(988),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1004),
                    MS17Data.My.Resources.Resources.WHERETransactionSet
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1038), order4);
                var order5 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPracticeID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1070),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1084),
                    MS17Data.My.Resources.Resources.WHEREPracticeID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1110), order5);
                var order6 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMiscellaneous,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1134),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1150),
                    MS17Data.My.Resources.Resources.WHEREMiscellaneous
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1190), order6);
                var order7 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOHOptions,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1220),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1234),
                    MS17Data.My.Resources.Resources.WHEREOHOptions
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1258), order7);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1282))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGroup,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1288),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1312),
                    MS17Data.My.Resources.Resources.WHEREGroup
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1368), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGroupID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1382),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1396),
                    MS17Data.My.Resources.Resources.WHEREGroupID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1416), order2);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1434))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLFacility,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1440),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1464),
                    MS17Data.My.Resources.Resources.WHEREFacility
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1508), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLFacilityID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1528),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1542),
                    MS17Data.My.Resources.Resources.WHEREFacilityID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1568), order2);
                // This reuses the group ID query and filter already given for another band. Only
                // the key and the two literal strings differ, so an edit to the shared resource
                // changes both bands.
                var order3 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGroupID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1592),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1606),
                    MS17Data.My.Resources.Resources.WHEREGroupID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1626), order3);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1644))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLInsurance,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1650),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1674),
                    MS17Data.My.Resources.Resources.WHEREInsurance
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1720), order1);
                // This also reuses the shared group ID query and filter, so those resources feed
                // three bands in all.
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGroupID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1742),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1756),
                    MS17Data.My.Resources.Resources.WHEREGroupID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1776), order2);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1794))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1800),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1824),
                    MS17Data.My.Resources.Resources.WHEREProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1868), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLProviderID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1888),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1902),
                    MS17Data.My.Resources.Resources.WHEREProviderID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1928), order2);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1952))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLInsured,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1958),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(1982),
                    MS17Data.My.Resources.Resources.WHEREInsured
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2024), order1);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2042))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPatient,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2048),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2072),
                    MS17Data.My.Resources.Resources.WHEREPatient
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2114), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLCase,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2132),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2156),
                    MS17Data.My.Resources.Resources.WHERECase
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2192), order2);
                var order3 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPatientCustom,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2204),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2228),
                    MS17Data.My.Resources.Resources.WHEREPatientCustom
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2284), order3);
                var order4 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLCaseCustom,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2314),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2338),
                    MS17Data.My.Resources.Resources.WHERECaseCustom
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2388), order4);
                var order5 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGuarantor,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2412),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2426),
                    MS17Data.My.Resources.Resources.WHEREGuarantor
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2448), order5);
                var order6 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLAppointment,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2470),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2484),
                    MS17Data.My.Resources.Resources.WHEREAppointment
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2520), order6);
                var order7 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLConditionCode,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2546),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2560),
                    MS17Data.My.Resources.Resources.WhereConditionCode
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2592), order7);
                var order8 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLRPTServiceTypeCode,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2624),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2640),
                    MS17Data.My.Resources.Resources.WHERERPTServiceTypeCode
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2680), order8);
                var order9 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOHReason,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2720),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2736),
                    MS17Data.My.Resources.Resources.WHEREOHReason
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2776), order9);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2816))
            {
                // This band has the most entries. The twelve diagnosis entries further down differ
                // only by their numbered query, filter and literals, and their keys must stay
                // distinct for Add to succeed.
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaim,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2822),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2838),
                    MS17Data.My.Resources.Resources.WHEREClaim
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2876), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOtherInsured,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2890),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2904),
                    MS17Data.My.Resources.Resources.WHEREOtherInsured
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2958), order2);
                var order3 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOtherInsurance,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(2986),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3000),
                    MS17Data.My.Resources.Resources.WHEREOtherInsurance
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3058), order3);
                var order4 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLReferringProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3090),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3104),
                    MS17Data.My.Resources.Resources.WHEREReferringProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3144), order4);
                var order5 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLSupervisingProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3182),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3196),
                    MS17Data.My.Resources.Resources.WHERESupervisingProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3240), order5);
                var order6 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimEOB,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3282),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3298),
                    MS17Data.My.Resources.Resources.WHEREClaimEOB
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3320), order6);
                var order7 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPCP,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3330),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3344),
                    MS17Data.My.Resources.Resources.WHEREPCP
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3390), order7);
                var order8 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLGroupTaxonomy,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3432),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3446),
                    MS17Data.My.Resources.Resources.WHEREGroupTaxonomy
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3478), order8);
                var order9 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLDualTaxonomy,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3508),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3522),
                    MS17Data.My.Resources.Resources.WHEREDualTaxonomy
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3552), order9);
                var order10 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLReferringID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3580),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3594),
                    MS17Data.My.Resources.Resources.WHEREReferringID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3622), order10);
                var order11 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLSupervisingID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3648),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3662),
                    MS17Data.My.Resources.Resources.WHERESupervisingID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3694), order11);
                var order12 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOtherProviderID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3724),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3738),
                    MS17Data.My.Resources.Resources.WHEREOtherProviderID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3790), order12);
                var order13 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLSupervisingProvider2,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3824),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3838),
                    MS17Data.My.Resources.Resources.WHERESupervisingProvider2
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3884), order13);
                var order14 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLSupervisingID2,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3928),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3942),
                    MS17Data.My.Resources.Resources.WHERESupervisingID2
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(3976), order14);
                var order15 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOperatingProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4008),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4022),
                    MS17Data.My.Resources.Resources.WHEREOperatingProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4062), order15);
                var order16 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOperatingID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4100),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4114),
                    MS17Data.My.Resources.Resources.WHEREOperatingID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4160), order16);
                var order17 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOtherProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4186),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4200),
                    MS17Data.My.Resources.Resources.WHEREOtherProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4232), order17);
                var order18 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLOtherID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4262),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4276),
                    MS17Data.My.Resources.Resources.WHEREOtherID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4314), order18);
                var order19 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis1,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4332),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4346),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis1
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4384), order19);
                var order20 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis2,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4416),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4430),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis2
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4468), order20);
                var order21 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis3,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4500),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4514),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis3
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4552), order21);
                var order22 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis4,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4584),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4598),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis4
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4636), order22);
                var order23 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis5,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4668),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4682),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis5
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4720), order23);
                var order24 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis6,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4752),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4766),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis6
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4804), order24);
                var order25 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis7,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4836),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4850),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis7
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4888), order25);
                var order26 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis8,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4920),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4934),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis8
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(4972), order26);
                var order27 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis9,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5004),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5018),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis9
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5056), order27);
                var order28 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis10,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5088),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5102),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis10
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5142), order28);
                var order29 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis11,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5176),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5190),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis11
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5230), order29);
                var order30 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLClaimDiagnosis12,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5264),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5278),
                    MS17Data.My.Resources.Resources.WHEREClaimDiagnosis12
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5318), order30);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5352))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLCharge,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5358),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5372),
                    MS17Data.My.Resources.Resources.WHERECharge
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5422), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLProcedure,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5438),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5452),
                    MS17Data.My.Resources.Resources.WHEREProcedure
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5500), order2);
                var order3 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLNTE1,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5522),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5536),
                    MS17Data.My.Resources.Resources.WHERENTE1
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5548), order3);
                var order4 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLServiceProvider,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5560),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5574),
                    MS17Data.My.Resources.Resources.WHEREServiceProvider
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5610), order4);
                // The service provider ID query here is paired with the general provider ID filter
                // rather than a filter of its own. A change to that filter affects both the
                // provider band and this one.
                var order5 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLServiceProviderID,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5644),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5658),
                    MS17Data.My.Resources.Resources.WHEREProviderID
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5698), order5);
                var order6 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLServiceEOB,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5736),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5752),
                    MS17Data.My.Resources.Resources.WHEREServiceEOB
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5776), order6);
                var order7 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMEA1,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5786),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5800),
                    MS17Data.My.Resources.Resources.WHEREMEA1
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5812), order7);
                var order8 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMEA2,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5824),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5838),
                    MS17Data.My.Resources.Resources.WHEREMEA2
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5850), order8);
                var order9 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMEA3,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5862),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5876),
                    MS17Data.My.Resources.Resources.WHEREMEA3
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5888), order9);
                var order10 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMEA4,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5900),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5914),
                    MS17Data.My.Resources.Resources.WHEREMEA4
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5926), order10);
                var order11 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLMEA5,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5938),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5952),
                    MS17Data.My.Resources.Resources.WHEREMEA5
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5964), order11);
                var order12 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLCN1,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5976),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(5990),
                    MS17Data.My.Resources.Resources.WHERECN1
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6000), order12);
                var order13 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK1,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6010),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6024),
                    MS17Data.My.Resources.Resources.WHEREPWK1
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6036), order13);
                var order14 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK2,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6048),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6062),
                    MS17Data.My.Resources.Resources.WHEREPWK2
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6074), order14);
                var order15 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK3,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6086),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6100),
                    MS17Data.My.Resources.Resources.WHEREPWK3
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6112), order15);
                var order16 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK4,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6124),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6138),
                    MS17Data.My.Resources.Resources.WHEREPWK4
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6150), order16);
                var order17 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK5,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6162),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6176),
                    MS17Data.My.Resources.Resources.WHEREPWK5
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6188), order17);
                var order18 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK6,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6200),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6214),
                    MS17Data.My.Resources.Resources.WHEREPWK6
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6226), order18);
                var order19 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK7,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6238),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6252),
                    MS17Data.My.Resources.Resources.WHEREPWK7
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6264), order19);
                var order20 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK8,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6276),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6290),
                    MS17Data.My.Resources.Resources.WHEREPWK8
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6302), order20);
                var order21 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK9,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6314),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6328),
                    MS17Data.My.Resources.Resources.WHEREPWK9
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6340), order21);
                var order22 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLPWK10,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6352),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6366),
                    MS17Data.My.Resources.Resources.WHEREPWK10
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6380), order22);
            }
            else if (key == ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6394))
            {
                var order1 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLDrug,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6400),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6414),
                    MS17Data.My.Resources.Resources.WHEREDrug
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6458), order1);
                var order2 = new String[]
                {
                    MS17Data.My.Resources.Resources.SQLDrugProcedure,
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6470),
                    ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6484),
                    MS17Data.My.Resources.Resources.WHEREDrugProcedure
                };
                tables.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6542), order2);
            }

            // The dictionary is returned even when no branch matched, so callers receive an empty
            // dictionary and never null.
            return tables;
        }

        /// <summary>
        /// Reads the column layout of a query without fetching any rows. Each schema row gets three
        /// extra columns: a sequence number that steps by ten, the expression the query builder
        /// parsed for that column, and an empty string. The table name argument is not read in this
        /// body. A failure while opening the connection or reading the schema returns an empty
        /// DataTable. Other exceptions, such as an index past the parsed output columns, are
        /// rethrown to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public DataTable GetColumns(String tableName, String sqlString, String connString)
        {
            try
            {
                // The metadata provider and the command below each get their own OleDbConnection
                // built from the same connection string, so closing one of them does not affect
                // the other.
                var provider = new OLEDBMetadataProvider();
                provider.Connection = new OleDbConnection(connString);

                var qb = new QueryBuilder();
                qb.MetadataProvider = provider;
                qb.SyntaxProvider = new SQL92SyntaxProvider();

                try
                {
                    // A failure while loading metadata is swallowed, so the method still goes on
                    // to read the schema through the command.
                    qb.RefreshMetadata();
                }
                catch (Exception ex)
                {
                }

                // The query builder parses the original text, with its parameters intact. Its
                // output column statistics are read after the schema step and matched to the
                // schema rows by position.
                qb.SyncSQL = sqlString;

                var cmd = new OleDbCommand();
                cmd.Connection = new OleDbConnection(connString);
                cmd.CommandType = CommandType.Text;
                // The executed text has its parameters rewritten by DummyParms, so a query that
                // contains parameter markers can run in schema-only mode without any values being
                // supplied.
                cmd.CommandText = DummyParms(sqlString);
                IDataReader rdr = null;
                DataTable schemaTable;
                try
                {
                    cmd.Connection.Open();
                    // SchemaOnly asks the provider for column information alone, so no data rows
                    // are read from the practice database.
                    rdr = cmd.ExecuteReader(CommandBehavior.SchemaOnly);
                    schemaTable = rdr.GetSchemaTable();
                    rdr.Close();
                    cmd.Connection.Close();
                    rdr.Dispose();
                }
                catch (Exception ex)
                {
                    if (cmd != null)
                    {
                        if (cmd.Connection != null)
                        {
                            cmd.Connection.Close();
                            cmd.Connection = null;
                            cmd.Dispose();
                        }
                    }
                    if (rdr != null)
                    {
                        if (!rdr.IsClosed)
                        {
                            rdr.Close();
                        }
                        rdr.Dispose();
                    }
                    if (provider.Connection != null)
                    {
                        provider.Connection.Close();
                        provider.Connection = null;
                        provider.Dispose();
                    }
                    if (qb != null)
                    {
                        qb.Dispose();
                    }
                    // An empty table, not an exception, tells the caller the schema could not be
                    // read. The resources created above are released first.
                    return new DataTable();
                }

                // The loop matches schema rows to the parsed output columns by position. It
                // assumes the builder found at least as many output columns as the reader
                // returned. Otherwise the OutputColumns indexer throws, and the outer catch
                // rethrows that exception.
                var stats = qb.QueryStatistics;
                var cnt = (int)0;
                var index = (int)0;

                var vNewColumn1 = new DataColumn(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6650));
                vNewColumn1.DataType = System.Type.GetType(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6670));
                var vNewColumn2 = new DataColumn(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6698));
                vNewColumn2.DataType = System.Type.GetType(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6708));
                var vNewColumn3 = new DataColumn(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6738));
                vNewColumn3.DataType = System.Type.GetType(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6752));
                // The three added columns are appended after the provider's own schema columns, so
                // existing column positions in the schema table stay the same.
                schemaTable.Columns.AddRange(new DataColumn[] { vNewColumn1, vNewColumn2, vNewColumn3 });

                foreach (DataRow row in schemaTable.Rows)
                {
                    // The sequence steps by ten, for example 10, 20, 30 for three rows. The
                    // checked context throws OverflowException rather than wrapping past
                    // int.MaxValue, although that would take more than two hundred million rows.
                    cnt = checked(cnt + 10);
                    // Turns the sequence number back into a zero-based position. For example, 10
                    // gives 10/10.0 - 1 = 0 and 30 gives 2, so row n of the schema reads output
                    // column n - 1.
                    index = (int)Math.Round(cnt / 10.0 - 1);
                    row[ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6782)] = cnt;
                    row[ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6802)] = stats.OutputColumns[index].Expression;
                    // The third added column always starts as an empty string for every row.
                    row[ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6812)] = "";
                }
                cmd.Dispose();
                // Errors while disconnecting or disposing the metadata provider are ignored, so
                // the schema table that was already built is still returned.
                try
                {
                    provider.Disconnect();
                    provider.Connection.Close();
                    provider.Dispose();
                }
                catch (Exception ex)
                {
                }

                qb.Dispose();

                return schemaTable;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Rewrites parameter markers in the query text with a regular expression, using a fixed
        /// pattern and replacement, so the text can be run for schema alone. Only the text that is
        /// executed is changed. The query builder keeps the original text.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private String DummyParms(String sqlString)
        {
            String pattern = ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6826);
            return Regex.Replace(sqlString, pattern, ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6878));
        }

        /// <summary>
        /// Returns a new two-item list on every read, so a caller that adds to or removes from it
        /// does not change what later reads return.
        /// </summary>
        public List<String> CustomTableNames
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                List<String> ret = new List<String>();
                ret.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6888));
                ret.Add(ECo8dAxFuP8Y8VDWW5.b.Ygi2Fh0hm(6912));
                return ret;
            }
        }
    }
}
