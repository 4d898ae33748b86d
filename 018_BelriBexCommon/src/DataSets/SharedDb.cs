using System;
using System.Data;

namespace BelriBex.Common.DataSets
{
    /// <summary>
    /// The typed DataSet of the shared database's HL7 tables: HL7Smack, the identifiers shortened
    /// for the EMR (one row per library value), and HL7SmackSettings, the field sizes per library.
    /// </summary>
    public class SharedDb : DataSet
    {
        public SharedDb()
        {
            DataSetName = "SharedDb";
            Tables.Add(new HL7SmackDataTable());
            Tables.Add(new HL7SmackSettingsDataTable());
        }

        public class HL7SmackDataTable : DataTable
        {
            public HL7SmackDataTable()
            {
                TableName = "HL7Smack";
                Columns.Add("Library", typeof(string));
                Columns.Add("CoreValue", typeof(string));
                Columns.Add("EMRValue", typeof(string));
            }

            public DataColumn LibraryColumn { get { return Columns["Library"]; } }
            public DataColumn CoreValueColumn { get { return Columns["CoreValue"]; } }
            public DataColumn EMRValueColumn { get { return Columns["EMRValue"]; } }

            public HL7SmackRow this[int index]
            {
                get { return (HL7SmackRow)Rows[index]; }
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new HL7SmackRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(HL7SmackRow);
            }
        }

        public class HL7SmackRow : DataRow
        {
            internal HL7SmackRow(DataRowBuilder builder) : base(builder)
            {
            }

            private HL7SmackDataTable Smack { get { return (HL7SmackDataTable)Table; } }

            public string Library
            {
                get { return (string)this[Smack.LibraryColumn]; }
                set { this[Smack.LibraryColumn] = value; }
            }

            public string CoreValue
            {
                get { return (string)this[Smack.CoreValueColumn]; }
                set { this[Smack.CoreValueColumn] = value; }
            }

            public string EMRValue
            {
                get { return (string)this[Smack.EMRValueColumn]; }
                set { this[Smack.EMRValueColumn] = value; }
            }
        }

        public class HL7SmackSettingsDataTable : DataTable
        {
            public HL7SmackSettingsDataTable()
            {
                TableName = "HL7SmackSettings";
                Columns.Add("Library", typeof(string));
                Columns.Add("PracticePartnerSize", typeof(int));
                Columns.Add("WelnenixSize", typeof(int));
                Columns.Add("MedisoftSize", typeof(int));
            }

            public DataColumn LibraryColumn { get { return Columns["Library"]; } }
            public DataColumn PracticePartnerSizeColumn { get { return Columns["PracticePartnerSize"]; } }
            public DataColumn WelnenixSizeColumn { get { return Columns["WelnenixSize"]; } }
            public DataColumn MedisoftSizeColumn { get { return Columns["MedisoftSize"]; } }

            public HL7SmackSettingsRow this[int index]
            {
                get { return (HL7SmackSettingsRow)Rows[index]; }
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new HL7SmackSettingsRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(HL7SmackSettingsRow);
            }
        }

        public class HL7SmackSettingsRow : DataRow
        {
            internal HL7SmackSettingsRow(DataRowBuilder builder) : base(builder)
            {
            }

            private HL7SmackSettingsDataTable Settings { get { return (HL7SmackSettingsDataTable)Table; } }

            public string Library
            {
                get { return (string)this[Settings.LibraryColumn]; }
                set { this[Settings.LibraryColumn] = value; }
            }

            public int PracticePartnerSize
            {
                get { return (int)this[Settings.PracticePartnerSizeColumn]; }
                set { this[Settings.PracticePartnerSizeColumn] = value; }
            }

            public int WelnenixSize
            {
                get { return (int)this[Settings.WelnenixSizeColumn]; }
                set { this[Settings.WelnenixSizeColumn] = value; }
            }

            public int MedisoftSize
            {
                get { return (int)this[Settings.MedisoftSizeColumn]; }
                set { this[Settings.MedisoftSizeColumn] = value; }
            }
        }
    }
}
