using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CMLibrary;

namespace RevenueManager.Tests
{
    /// <summary>
    /// Runs the program's main window as a user would: it answers the questions its start asks (the
    /// registration dialog with "Continue", which runs the trial; the practice; the login) and picks
    /// menu items. Any other question (a message box) is closed and noted in Asked.
    /// </summary>
    public static class Driver
    {
        public static readonly List<string> Asked = new List<string>();

        /// <summary>Answers each modal window the job shows with the given handler, for as long as the job runs.</summary>
        public static void Answering(Func<Form, bool> answer, Action job)
        {
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    {
                        if (!f.Visible || !f.Modal || answer(f))
                            continue;
                        FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        Asked.Add(f.Text + ": " + (text == null ? "" : text.GetValue(f)));
                        f.DialogResult = DialogResult.Cancel;
                        f.Close();
                    }
                };
                timer.Start();
                job();
                timer.Stop();
            }
        }

        /// <summary>
        /// Shows the main window; its start-up work runs the licence check (answered "Continue": the
        /// trial), then the practice chooser and the login. A user without a password gets this one
        /// first, as the README's first-user step does.
        /// </summary>
        public static MainForm Start(string practice, string user, string password)
        {
            MainForm main = null;
            Answering(f =>
            {
                if (f is RegDialog)
                    return Press(f, "Continue");
                var chooser = f as CMPracticeSelectForm;
                if (chooser != null)
                {
                    ListBox list = All<ListBox>(chooser).First();
                    list.SelectedItem = list.Items.Cast<CMPractice>().First(p => p.Name == practice);
                    return Press(f, "OK");
                }
                var login = f as LoginForm;
                if (login != null)
                {
                    if (FirstLogin)
                    {
                        PasswordDialog.SetPassword(user, password);
                        FirstLogin = false;
                    }
                    login.UsernameTextBox.Text = user;
                    login.PasswordTextBox.Text = password;
                    return Press(f, "OK");
                }
                return false;
            }, () =>
            {
                main = new MainForm();
                main.Show();
                Application.DoEvents();
            });
            return main;
        }

        public static bool FirstLogin;

        public static bool Press(Control owner, string caption)
        {
            All<Button>(owner).First(b => b.Text == caption).PerformClick();
            return true;
        }

        public static IEnumerable<T> All<T>(Control owner) where T : Control
        {
            foreach (Control c in owner.Controls)
            {
                if (c is T)
                    yield return (T)c;
                foreach (T inner in All<T>(c))
                    yield return inner;
            }
        }

        /// <summary>Picks an item of the main menu, e.g. Click(main, "Tools", "Rules").</summary>
        public static void Click(Form main, params string[] path)
        {
            ToolStripItemCollection items = main.MainMenuStrip.Items;
            ToolStripItem item = null;
            foreach (string caption in path)
            {
                item = items.Cast<ToolStripItem>().First(i => i.Text == caption);
                var menu = item as ToolStripDropDownItem;
                if (menu != null)
                    items = menu.DropDownItems;
            }
            item.PerformClick();
            Application.DoEvents();
        }

        /// <summary>The panels the main window hosts.</summary>
        public static Panel Panel1(Form main)
        {
            return (Panel)main.Controls.Find("Panel1", false).Single();
        }

        /// <summary>
        /// The child process of the Exit test: args practice, user, password. It starts the program,
        /// writes "started" and picks File > Exit, which ends the process with code 0; 3 means Exit
        /// returned.
        /// </summary>
        public static int Main(string[] args)
        {
            MainForm main = Start(args[0], args[1], args[2]);
            Console.WriteLine(main.Visible && Declares.practice != null ? "started" : "not started: " + string.Join(" | ", Asked));
            Console.Out.Flush();
            Click(main, "File", "Exit");
            return 3;
        }
    }
}
