// The designer half of CSqlServer: the components it is made of (the practice and shared database
// connections and the adapter that reads one trigger by its ID) and their set-up.
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;

namespace HL7.DataLayer.SqlServerDL
{
    partial class CSqlServer
    {
        private IContainer components = null;
        private SqlConnection practiceConnection;
        internal SqlConnection sqlSharedConnection;
        private SqlDataAdapter daTriggerByID;
        private SqlCommand sqlSelectTriggerByID;

        /// <summary>
        /// The practice database's connection. The trigger adapter reads through the same one, so
        /// when RunScalar puts the previous connection back, the adapter follows it.
        /// </summary>
        internal SqlConnection sqlPracticeConnection
        {
            get { return practiceConnection; }
            set
            {
                practiceConnection = value;
                sqlSelectTriggerByID.Connection = value;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.sqlSharedConnection = new SqlConnection();
            this.sqlSelectTriggerByID = new SqlCommand();
            this.daTriggerByID = new SqlDataAdapter();
            this.sqlPracticeConnection = new SqlConnection();
            //
            // sqlSelectTriggerByID
            //
            this.sqlSelectTriggerByID.CommandText = "SELECT * FROM HL7Trigger WHERE ID = @ID";
            this.sqlSelectTriggerByID.Parameters.Add(new SqlParameter("@ID", SqlDbType.VarChar, 36, "ID"));
            //
            // daTriggerByID
            //
            this.daTriggerByID.SelectCommand = this.sqlSelectTriggerByID;
        }

        #endregion
    }
}
