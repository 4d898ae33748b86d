using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CMLibrary;
using CMLibrary.Security;
using ImpGuide;
using Microsoft.Win32;
using Xunit;

namespace RevenueManager.Tests
{
    /// <summary>
    /// A machine on its first start: this program's registry key (under the tests' own HOME) points at
    /// a new root data folder and at the test build as the program folder. The CM database list is
    /// made as the start-up makes it, one practice is added to it, and the main window is started
    /// once, behind the licence check (the trial), with that practice and its Administrator.
    /// </summary>
    public class ProgramFixture : IDisposable
    {
        public const string PracticeName = "Test Clinic";
        public const string User = "Administrator";
        public string Password = "first-password";
        public readonly string Home = Environment.GetEnvironmentVariable("HOME");
        public readonly string Root;
        public readonly MainForm Main;

        public ProgramFixture()
        {
            Assert.Equal("/tmp/revenuemanager-tests", Home);
            if (Directory.Exists(Home))
                Directory.Delete(Home, true);
            Root = Path.Combine(Home, "cmdata") + "/";
            Directory.CreateDirectory(Root);
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey("BriraVio\\CMCM"))
            {
                key.SetValue("RootDataPath", Root);
                key.SetValue("ProgramFolder", AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'));
                key.SetValue("PMS", "LORVOMEX");
                key.SetValue("PMSwriteVersion", "LY14");
            }
            Driver.Answering(f => false, () => Assert.True(MainForm.CheckCMDBList()));
            string folder = Path.Combine(Home, "practices", "TEST") + "/";
            Directory.CreateDirectory(folder);
            File.WriteAllBytes(folder + "cm4.mdb", new byte[0]);
            // Its practice database is the catalog TEST of the SQL Server stand-in that .ci/run starts.
            Execute(Declares.db.CMDBListConnection, "INSERT INTO Practices (Practice_Code, Practice_Name, PM_System_ID, CM_Datapath, PM_ServerName, PM_Password) VALUES (?, ?, ?, ?, ?, ?)",
                Guid.NewGuid().ToString(), PracticeName, "TEST", folder, "127.0.0.1,14330", "pw");
            Driver.FirstLogin = true;
            Main = Driver.Start(PracticeName, User, Password);
            Assert.Empty(Driver.Asked);
        }

        public static int Execute(IDbConnection conn, string sql, params object[] values)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                foreach (object v in values)
                {
                    IDbDataParameter p = cmd.CreateParameter();
                    p.Value = v;
                    cmd.Parameters.Add(p);
                }
                return cmd.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
            Declares.db.CloseAll();
        }
    }

    [CollectionDefinition("Program")]
    public class ProgramCollection : ICollectionFixture<ProgramFixture>
    {
    }

    [Collection("Program")]
    public class ProgramTests
    {
        private readonly ProgramFixture mProgram;

        public ProgramTests(ProgramFixture program)
        {
            mProgram = program;
            Driver.Asked.Clear();
        }

        [Fact]
        public void MainWindowStartsInTheTrialWithThePracticeAndItsUser()
        {
            Assert.True(mProgram.Main.Visible);
            Assert.True(License.Instance.Trial);
            Assert.Equal(ProgramFixture.PracticeName, Declares.practice.Name);
            Assert.Equal("Revenue Manager - " + ProgramFixture.PracticeName, mProgram.Main.Text);
            Assert.True(Csla.ApplicationContext.User.Identity.IsAuthenticated);
            Assert.Equal(ProgramFixture.User, Declares.loginUserName);
            Assert.True(Csla.ApplicationContext.User.IsInRole(RoleList.CentralManagement));
        }

        [Fact]
        public void BatchLogListsTheBatches()
        {
            ProgramFixture.Execute(Declares.db.CMDBListConnection,
                "INSERT INTO Batch_log (Interchange_Number, Group_Number, Date_Created, User_Code, Receiver, Practice_ID, IG_Name, IG_Type, Outbound) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)",
                4711, 1, DateTime.Now, "ADMIN", "RECV", Declares.practice.Id.ToString(), "270", "270", true);
            Driver.Answering(f => false, () => Driver.Click(mProgram.Main, "Eligibility", "Batch Log"));
            BatchLogEditor log = Driver.Panel1(mProgram.Main).Controls.OfType<BatchLogEditor>().Single();
            Assert.True(log.Visible);
            Assert.Contains(log.Log.Cast<BatchLogItem>(), b => b.InterchangeNumber == 4711 && b.Practicename.Trim() == ProgramFixture.PracticeName);
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void SubscriptionInfoShowsTheTrialAndThePractice()
        {
            string summary = null;
            string[] practices = null;
            Driver.Answering(f =>
            {
                var viewer = f as SubViewer;
                if (viewer == null)
                    return false;
                summary = viewer.Summary.Text;
                practices = viewer.Practices.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value + "/" + r.Cells[1].Value).ToArray();
                return Driver.Press(f, "Close");
            }, () => Driver.Click(mProgram.Main, "Tools", "Subscription Info"));
            Assert.StartsWith("Trial: installed", summary);
            Assert.Contains(ProgramFixture.PracticeName + "/TEST", practices);
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void ResetPasswordGivesTheUserANewPassword()
        {
            Driver.Answering(f =>
            {
                var dialog = f as PasswordDialog;
                if (dialog == null)
                    return false;
                Assert.Equal(ProgramFixture.User, dialog.UserBox.SelectedItem);
                dialog.NewPassword.Text = "second-password";
                dialog.Confirm.Text = "second-password";
                return Driver.Press(f, "OK");
            }, () => Driver.Click(mProgram.Main, "Support", "Reset Password"));
            Assert.False(CMPrincipal.Login(ProgramFixture.User, mProgram.Password));
            Assert.True(CMPrincipal.Login(ProgramFixture.User, "second-password"));
            mProgram.Password = "second-password";
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void ImplementationGuideEditorMakesAGuide()
        {
            Driver.Answering(f => false, () => Driver.Click(mProgram.Main, "Tools", "Implementation Guides"));
            IGuideEditor editor = Driver.Panel1(mProgram.Main).Controls.OfType<IGuideEditor>().Single();
            Assert.True(editor.Visible);
            Driver.Answering(f => false, () =>
            {
                Driver.Press(editor, "New");
                Driver.Press(editor, "Save");
            });
            Assert.True(File.Exists(Path.Combine(IGuide.Folder, "New Guide.xml")));
            Assert.False(editor.IsDirty);
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void AGuideOpenedAndClosedUnchangedIsNotAskedAbout()
        {
            IGuide guide = IGuide.Eligibility270();
            guide.Name = "ACME 270";
            guide.Save(IGuide.Folder);
            // The editor is opened anew: one left open by another test is closed first.
            foreach (IGuideEditor open in Driver.Panel1(mProgram.Main).Controls.OfType<IGuideEditor>().ToList())
                Driver.Answering(f => false, () => Driver.Press(open, "Close"));
            Driver.Asked.Clear();
            Driver.Answering(f => false, () => Driver.Click(mProgram.Main, "Tools", "Implementation Guides"));
            IGuideEditor editor = Driver.Panel1(mProgram.Main).Controls.OfType<IGuideEditor>().Single();
            Driver.Answering(f => false, () => Driver.Press(editor, "Close"));
            Assert.Empty(Driver.Panel1(mProgram.Main).Controls.OfType<IGuideEditor>());
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void RulesEditorSavesARuleSet()
        {
            string file = Path.Combine(mProgram.Home, "payer.ruleset");
            File.WriteAllLines(file, new[] { "Payer rules", "[Rule] Policy number", "If Claim.PolicyNumber = \"\" Then Error(\"missing\")" });
            RuleSets sets = RuleSets.GetRuleSets("");
            RuleSet rs = RuleSet.ImportFromFile(file);
            rs.ID = Guid.NewGuid();
            rs.MarkMeNew();
            sets.Add(rs);
            sets.Save();

            Driver.Answering(f => false, () => Driver.Click(mProgram.Main, "Tools", "Rules"));
            RulesEditor editor = Driver.Panel1(mProgram.Main).Controls.OfType<RulesEditor>().Single();
            Assert.True(editor.Visible);
            TextBox description = Driver.All<TextBox>(editor).First(t => t.Text == "Payer rules");
            Driver.Answering(f => false, () =>
            {
                description.Text = "Payer rules, checked";
                Driver.Press(editor, "Save");
            });
            Assert.Contains(RuleSets.GetRuleSets("").Cast<RuleSet>(), s => s.Description.Trim() == "Payer rules, checked");
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void SetupAndEligibilityItemsOpenTheBackEndsPanels()
        {
            Assert.Equal("LORVOMEX", Declares.myPMS.PMSName);
            Assert.Same(Declares.db.PostingMgr.GetType(), Declares.myPMS.Posting.GetType());
            var items = new[] {
                new[] { "Setup", "Practice Options", "PracticeOptionsEditor" }, new[] { "Setup", "Practice", "PracticeEditor" },
                new[] { "Setup", "Payers", "PayerEditor" }, new[] { "Setup", "Payer Edits", "PayerEditsEditor" },
                new[] { "Setup", "Providers", "ProviderEditor" }, new[] { "Setup", "Referring Providers", "ReferringProviderEditor" },
                new[] { "Setup", "Provider IDs (PINs)", "PINEditor" }, new[] { "Setup", "Receivers", "ReceiverEditor" },
                new[] { "Setup", "Communications", "SessionsEditor" }, new[] { "Setup", "Smart Screens", "SmartScreenEditor" },
                new[] { "Eligibility", "Appointments", "AppointmentEditor" }, new[] { "Eligibility", "Eligibility Receivers", "PayerEligibilityEditor" } };
            // Smart Screens takes the role rcmadministrator or rcmuser (MainForm), which a CM user is given in CMUsers.Roles.
            ((CMIdentity)Csla.ApplicationContext.User.Identity).AddRole(new System.Collections.Generic.List<string> { "rcmuser" });
            // The program as start.sh runs it, with no arguments (the test host's own are no connection strings).
            Declares.myPMS.CommandInterpreter.Args = new System.Collections.ObjectModel.ReadOnlyCollection<string>(new string[0]);
            foreach (string[] item in items)
            {
                Driver.Answering(f => false, () => Driver.Click(mProgram.Main, item[0], item[1]));
                WinPart shown = Driver.Panel1(mProgram.Main).Controls.OfType<WinPart>().Single(p => p.Visible);
                Assert.Equal(item[2], shown.GetType().Name);
            }
            Assert.Empty(Driver.Asked);
        }

        [Fact]
        public void ExitEndsTheProgram()
        {
            var start = new ProcessStartInfo("mono", "\"" + typeof(Driver).Assembly.Location + "\" \"" + ProgramFixture.PracticeName + "\" "
                + ProgramFixture.User + " " + mProgram.Password)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process child = Process.Start(start))
            {
                string said = child.StandardOutput.ReadLine();
                Assert.True(child.WaitForExit(60000));
                Assert.Equal("started", said);
                Assert.Equal(0, child.ExitCode);
            }
        }
    }
}
