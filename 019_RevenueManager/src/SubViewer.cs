// The subscription window of the main window (missing from the tree; written from MainForm.cs):
// the licence (trial or registered) and its subscription, one row for each practice.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CMLibrary;
using RCMLicense;

namespace RevenueManager
{
    public class SubViewer : Form
    {
        public readonly Label Summary = new Label { Dock = DockStyle.Top, Height = 96, Padding = new Padding(8) };
        public readonly DataGridView Practices = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };

        public SubViewer()
        {
            Text = "Subscription";
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            ClientSize = new Size(560, 320);
            var close = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(Practices);
            Controls.Add(Summary);
            Controls.Add(close);
            AcceptButton = close;
            CancelButton = close;

            License license = Declares.mylicense;
            Subscription sub = license.Subscription;
            Summary.Text = (license.Trial
                    ? "Trial: installed " + license.InstalledDate.ToShortDateString() + ", ends " + license.InstalledDate.AddDays(31).ToShortDateString()
                    : "Registered: serial number " + license.SerialNumber + ", expires " + license.Expiration.ToShortDateString())
                + Environment.NewLine + "Subscription serial number: " + sub.SerialNumber
                + Environment.NewLine + "Last check-in: " + (sub.LastCheckIn == DateTime.MinValue ? "never" : sub.LastCheckIn.ToShortDateString())
                + Environment.NewLine + sub.StatusMessage;
            Practices.Columns.Add("Practice", "Practice");
            Practices.Columns.Add("PMSID", "PMS id");
            Practices.Columns.Add("Active", "Active");
            Practices.Columns.Add("Expires", "Expires");
            CMPracticeList names = Declares.practice == null ? null : CMPracticeList.GetList("");
            foreach (SubPractice sp in sub.Practices.Values.Where(p => !p.Removed))
            {
                CMPractice p = names?.Cast<CMPractice>().FirstOrDefault(x => x.Id == sp.ID);
                Practices.Rows.Add(p == null ? "" : p.Name, sp.PMSID, sp.Active ? "yes" : "no", sp.ExpireDate.ToShortDateString());
            }
        }
    }
}
