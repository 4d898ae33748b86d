// Resets the password of a CM user (missing from the tree; written from MainForm.cs): the users of
// the current practice's CMUsers table, the new password twice. The password is kept as CMIdentity
// checks it, the SHA-512 of its text.
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using CMLibrary;

namespace RevenueManager
{
    public class PasswordDialog : Form
    {
        public readonly ComboBox UserBox = new ComboBox { Left = 130, Top = 14, Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
        public readonly TextBox NewPassword = new TextBox { Left = 130, Top = 46, Width = 200, UseSystemPasswordChar = true };
        public readonly TextBox Confirm = new TextBox { Left = 130, Top = 78, Width = 200, UseSystemPasswordChar = true };

        public PasswordDialog()
        {
            Text = "Reset Password";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(350, 150);
            var ok = new Button { Text = "OK", Left = 146, Top = 112, Width = 88 };
            var cancel = new Button { Text = "Cancel", Left = 242, Top = 112, Width = 88, DialogResult = DialogResult.Cancel };
            ok.Click += OK_Click;
            Controls.AddRange(new Control[] { new Label { Text = "User", Left = 12, Top = 17, Width = 116 }, UserBox,
                new Label { Text = "New password", Left = 12, Top = 49, Width = 116 }, NewPassword,
                new Label { Text = "Confirm password", Left = 12, Top = 81, Width = 116 }, Confirm, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;

            using (IDbCommand cmd = Declares.db.CMConnection.CreateCommand())
            {
                cmd.CommandText = "SELECT UserName FROM CMUsers ORDER BY UserName";
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                        UserBox.Items.Add(dr.GetString(0).Trim());
                }
            }
            int me = UserBox.FindStringExact(Declares.loginUserName);
            UserBox.SelectedIndex = me >= 0 ? me : (UserBox.Items.Count > 0 ? 0 : -1);
        }

        private void OK_Click(object sender, EventArgs e)
        {
            if (UserBox.SelectedItem == null || NewPassword.Text.Length == 0 || NewPassword.Text != Confirm.Text)
            {
                MessageBox.Show("Choose a user and type the same new password twice.", Text);
                return;
            }
            SetPassword((string)UserBox.SelectedItem, NewPassword.Text);
            DialogResult = DialogResult.OK;
        }

        /// <summary>Gives the CM user this password; False when there is no such user.</summary>
        public static bool SetPassword(string userName, string password)
        {
            var hash = new CMLibrary.Crypto.Hash(CMLibrary.Crypto.Hash.Provider.SHA512);
            hash.Calculate(new CMLibrary.Crypto.Data(password));
            using (IDbCommand cmd = Declares.db.CMConnection.CreateCommand())
            {
                cmd.CommandText = "UPDATE CMUsers SET Password = ? WHERE UserName = ?";
                foreach (object value in new object[] { hash.Value.Hex, userName })
                {
                    IDbDataParameter p = cmd.CreateParameter();
                    p.Value = value;
                    cmd.Parameters.Add(p);
                }
                return cmd.ExecuteNonQuery() == 1;
            }
        }
    }
}
