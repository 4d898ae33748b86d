// The login dialog MainForm.Login shows (missing from the tree; written from its caller): the user
// name and password; OK logs the user in as a CM user (CMPrincipal), Retry means "change practice",
// Cancel ends the program.
using System;
using System.Drawing;
using System.Windows.Forms;
using CMLibrary;
using CMLibrary.Security;

namespace RevenueManager
{
    public class LoginForm : Form
    {
        public readonly TextBox UsernameTextBox = new TextBox { Left = 110, Top = 16, Width = 200 };
        public readonly TextBox PasswordTextBox = new TextBox { Left = 110, Top = 48, Width = 200, UseSystemPasswordChar = true };

        public LoginForm()
        {
            Text = "Login";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(330, 126);
            var ok = new Button { Text = "OK", Left = 20, Top = 86, Width = 90 };
            var practice = new Button { Text = "Change Practice", Left = 116, Top = 86, Width = 100, DialogResult = DialogResult.Retry };
            var cancel = new Button { Text = "Cancel", Left = 222, Top = 86, Width = 90, DialogResult = DialogResult.Cancel };
            ok.Click += OK_Click;
            Controls.AddRange(new Control[] { new Label { Text = "User name", Left = 12, Top = 19, Width = 96 }, UsernameTextBox,
                new Label { Text = "Password", Left = 12, Top = 51, Width = 96 }, PasswordTextBox, ok, practice, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            PasswordTextBox.Text = "";
            (UsernameTextBox.Text.Length == 0 ? UsernameTextBox : PasswordTextBox).Focus();
        }

        // A CM user is logged in here; anyone else is left to the PMS back end's login (MainForm),
        // and without a back end the form stays open.
        private void OK_Click(object sender, EventArgs e)
        {
            if (!CMPrincipal.Login(UsernameTextBox.Text.Trim(), PasswordTextBox.Text) && Declares.myPMS == null)
            {
                MessageBox.Show("The user name or password is not right.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                PasswordTextBox.Focus();
                return;
            }
            DialogResult = DialogResult.OK;
        }
    }
}
