// The batch log panel the main window opens (missing from the tree; written from MainForm.cs):
// the interchanges sent and received, newest first, from the Batch_log table of the CM database
// list (CMLibrary.BatchLog).
using System;
using System.Windows.Forms;
using CMLibrary;

namespace RevenueManager
{
    public class BatchLogEditor : WinPart
    {
        private readonly DataGridView mGrid = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, SelectionMode = DataGridViewSelectionMode.FullRowSelect
        };
        private readonly Label mStatus = new Label { Dock = DockStyle.Bottom, Height = 20 };

        public BatchLogEditor()
        {
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            var refresh = new Button { Text = "Refresh", AutoSize = true };
            var close = new Button { Text = "Close", AutoSize = true };
            refresh.Click += (s, e) => LoadLog();
            close.Click += (s, e) => CloseMe();
            buttons.Controls.AddRange(new Control[] { refresh, close });
            Controls.Add(mGrid);
            Controls.Add(buttons);
            Controls.Add(mStatus);
            LoadLog();
        }

        protected override object GetIdValue()
        {
            return "Batch Log";
        }

        public BatchLog Log { get; private set; }

        private void LoadLog()
        {
            try
            {
                Log = BatchLog.GetList("");
                mGrid.DataSource = Log;
                mStatus.Text = Log.Count + " batches";
            }
            catch (Exception ex)
            {
                mStatus.Text = "The batch log could not be read: " + ex.Message;
            }
        }
    }
}
