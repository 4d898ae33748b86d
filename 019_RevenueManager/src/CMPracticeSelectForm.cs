// The practice chooser MainForm.ChoosePractice shows (missing from the tree; written from its
// caller): the practices of the CM database list; OK returns the chosen one.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CMLibrary;

namespace RevenueManager
{
    public class CMPracticeSelectForm : Form
    {
        private readonly ListBox mList = new ListBox { Left = 12, Top = 32, Width = 356, Height = 180, DisplayMember = "Name", IntegralHeight = false };
        private readonly Label mNote = new Label { Left = 12, Top = 10, Width = 356 };
        private readonly Button mOK = new Button { Text = "OK", Left = 188, Top = 222, Width = 86, DialogResult = DialogResult.OK };

        public CMPracticeSelectForm()
        {
            Text = "Select Practice";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(380, 258);
            var cancel = new Button { Text = "Cancel", Left = 282, Top = 222, Width = 86, DialogResult = DialogResult.Cancel };
            mList.DoubleClick += (s, e) => { if (mList.SelectedItem != null) DialogResult = DialogResult.OK; };
            mList.SelectedIndexChanged += (s, e) => mOK.Enabled = mList.SelectedItem != null;
            Controls.AddRange(new Control[] { mNote, mList, mOK, cancel });
            AcceptButton = mOK;
            CancelButton = cancel;
        }

        /// <summary>The practices to choose from.</summary>
        public CMPracticeList Practices
        {
            set
            {
                mList.Items.Clear();
                foreach (CMPractice p in value)
                    mList.Items.Add(p);
                mNote.Text = mList.Items.Count == 0 ? "No practice is set up yet." : "Choose the practice to work in:";
                mOK.Enabled = false;
                if (mList.Items.Count > 0)
                    mList.SelectedIndex = 0;
            }
        }

        /// <summary>The id (a Guid as text) of the practice to offer first.</summary>
        public string SelectedId
        {
            set
            {
                CMPractice p = mList.Items.Cast<CMPractice>().FirstOrDefault(x => string.Equals(x.Id.ToString(), value, StringComparison.OrdinalIgnoreCase));
                if (p != null)
                    mList.SelectedItem = p;
            }
        }

        /// <summary>The chosen practice.</summary>
        public CMPractice Practice
        {
            get { return (CMPractice)mList.SelectedItem; }
        }
    }
}
