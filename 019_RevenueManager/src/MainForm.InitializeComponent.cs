// The half of MainForm that was missing from the tree (its designer part and the members the
// handlers of MainForm.cs and MainForm.Designer.cs call): the bar manager with every item those
// handlers name, Panel1 that hosts the panels (WinParts), the start-up work and the helpers.
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CMLibrary;
using CMLibrary.Security;
using DevExpress.XtraBars;

namespace RevenueManager
{
    public partial class MainForm
    {
        private const string Title = "Revenue Manager";

        private IContainer components;
        private BarManager barManager1;
        private Bar barMainMenu;
        private Bar barTools;
        private Bar barStatus;
        private BarDockControl barDockControlTop;
        private BarDockControl barDockControlBottom;
        private BarDockControl barDockControlLeft;
        private BarDockControl barDockControlRight;
        private BarSubItem mnuFile;
        private BarSubItem mnuSetup;
        private BarSubItem mnuEligibility;
        private BarSubItem mnuTools;
        private BarSubItem btSupportMenu;
        private BarButtonItem btLogin;
        private BarButtonItem btChangePractice;
        private BarButtonItem btExit;
        private BarButtonItem btPreferences;
        private BarButtonItem btPractice;
        private BarButtonItem btInsurance;
        private BarButtonItem btInsuranceEdits;
        private BarButtonItem btProviders;
        private BarButtonItem btReferringProviders;
        private BarButtonItem btPINs;
        private BarButtonItem btReceivers;
        private BarButtonItem btCommunications;
        private BarButtonItem btSmartScreens;
        private BarButtonItem btEligibility;
        private BarButtonItem btEligibilityReceivers;
        private BarButtonItem btBatchLog;
        private BarButtonItem btImplementationGuide;
        private BarButtonItem btEditRules;
        private BarButtonItem btSubInfo;
        private BarButtonItem btEligTest;
        private BarButtonItem btResetPassword;
        private BarButtonItem btImportConnection;
        private BarButtonItem btExportConnection;
        private BarButtonItem btRegServerURL;
        private BarStaticItem LoginLabel;
        private Panel Panel1;

        // The user logged in through the CM users (Login).
        private CMPrincipal mUser;
        private readonly Timer mLogoffTimer = new Timer { Interval = 30000 };
        private readonly ActivityFilter mActivity = new ActivityFilter();
        private int mLogoffMinutes;

        public MainForm()
        {
            InitializeComponent();
            Load += MainForm_Load;
            Shown += MainForm_Shown;
            FormClosing += MainForm_FormClosing;
            mLogoffTimer.Tick += LogoffTimer_Tick;
            Application.AddMessageFilter(mActivity);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Application.RemoveMessageFilter(mActivity);
                mLogoffTimer.Dispose();
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private BarButtonItem Button(string caption, ItemClickEventHandler click)
        {
            var item = new BarButtonItem { Caption = caption, Id = barManager1.Items.Count, Name = caption };
            item.ItemClick += click;
            barManager1.Items.Add(item);
            return item;
        }

        private BarSubItem SubMenu(string caption, params BarItem[] items)
        {
            var menu = new BarSubItem { Caption = caption, Id = barManager1.Items.Count, Name = caption };
            foreach (BarItem item in items)
                menu.LinksPersistInfo.Add(new LinkPersistInfo(item));
            barManager1.Items.Add(menu);
            return menu;
        }

        private void InitializeComponent()
        {
            components = new Container();
            barManager1 = new BarManager(components);
            barMainMenu = new Bar { BarName = "Main menu", DockStyle = BarDockStyle.Top };
            barTools = new Bar { BarName = "Tools", DockStyle = BarDockStyle.Top, DockRow = 1 };
            barStatus = new Bar { BarName = "Status bar", DockStyle = BarDockStyle.Bottom, CanDockStyle = BarCanDockStyle.Bottom };
            barDockControlTop = new BarDockControl();
            barDockControlBottom = new BarDockControl();
            barDockControlLeft = new BarDockControl();
            barDockControlRight = new BarDockControl();
            Panel1 = new Panel { Dock = DockStyle.Fill, Name = "Panel1" };
            ((ISupportInitialize)barManager1).BeginInit();
            SuspendLayout();

            btLogin = Button("Login", btLogin_ItemClick_1);
            btChangePractice = Button("Change Practice", btChangePractice_ItemClick);
            btExit = Button("Exit", btExit_ItemClick);
            btPreferences = Button("Practice Options", btPreferences_ItemClick);
            btPractice = Button("Practice", btPractice_ItemClick);
            btInsurance = Button("Payers", btInsurance_ItemClick);
            btInsuranceEdits = Button("Payer Edits", btInsuranceEdits_ItemClick);
            btProviders = Button("Providers", btProviders_ItemClick);
            btReferringProviders = Button("Referring Providers", btReferringProviders_ItemClick);
            btPINs = Button("Provider IDs (PINs)", btPINs_ItemClick);
            btReceivers = Button("Receivers", btReceivers_ItemClick);
            btCommunications = Button("Communications", btCommunications_ItemClick);
            btSmartScreens = Button("Smart Screens", btSmartScreens_ItemClick);
            btEligibility = Button("Appointments", btEligibility_ItemClick);
            btEligibilityReceivers = Button("Eligibility Receivers", btEligibilityReceivers_ItemClick);
            btBatchLog = Button("Batch Log", btBatchLog_ItemClick);
            btImplementationGuide = Button("Implementation Guides", btImplementationGuide_ItemClick);
            btEditRules = Button("Rules", btEditRules_ItemClick);
            btSubInfo = Button("Subscription Info", btSubInfo_ItemClick);
            btEligTest = Button("Eligibility Test (test001)", btEligTest_ItemClick);
            btResetPassword = Button("Reset Password", btResetPassword_ItemClick);
            btImportConnection = Button("Import Connection", btImportConnection_ItemClick);
            btExportConnection = Button("Export Connection", btExportConnection_ItemClick);
            btRegServerURL = Button("Registration Server URL", btRegServerURL_ItemClick);
            LoginLabel = new BarStaticItem { Caption = "Not logged in", Id = barManager1.Items.Count, Name = "LoginLabel", AutoSize = BarStaticItemSize.Spring, TextAlignment = System.Drawing.StringAlignment.Near };
            barManager1.Items.Add(LoginLabel);

            mnuFile = SubMenu("File", btLogin, btChangePractice, btExit);
            mnuSetup = SubMenu("Setup", btPreferences, btPractice, btInsurance, btInsuranceEdits, btProviders, btReferringProviders,
                btPINs, btReceivers, btCommunications, btSmartScreens);
            mnuEligibility = SubMenu("Eligibility", btEligibility, btEligibilityReceivers, btBatchLog);
            mnuTools = SubMenu("Tools", btImplementationGuide, btEditRules, btSubInfo);
            btSupportMenu = SubMenu("Support", btResetPassword, btEligTest, btImportConnection, btExportConnection, btRegServerURL);
            btSupportMenu.Visibility = BarItemVisibility.Never;
            btSubInfo.Enabled = false;

            barMainMenu.LinksPersistInfo.AddRange(new[] { new LinkPersistInfo(mnuFile), new LinkPersistInfo(mnuSetup),
                new LinkPersistInfo(mnuEligibility), new LinkPersistInfo(mnuTools), new LinkPersistInfo(btSupportMenu) });
            barTools.LinksPersistInfo.AddRange(new[] { new LinkPersistInfo(btLogin), new LinkPersistInfo(btChangePractice),
                new LinkPersistInfo(btBatchLog, true), new LinkPersistInfo(btImplementationGuide), new LinkPersistInfo(btEditRules),
                new LinkPersistInfo(btExit, true) });
            barStatus.LinksPersistInfo.Add(new LinkPersistInfo(LoginLabel));
            barManager1.Bars.AddRange(new[] { barMainMenu, barTools, barStatus });
            barManager1.DockControls.Add(barDockControlTop);
            barManager1.DockControls.Add(barDockControlBottom);
            barManager1.DockControls.Add(barDockControlLeft);
            barManager1.DockControls.Add(barDockControlRight);
            barManager1.Form = this;
            barManager1.MainMenu = barMainMenu;
            barManager1.StatusBar = barStatus;
            barManager1.MaxItemId = barManager1.Items.Count;

            ClientSize = new System.Drawing.Size(1000, 700);
            Controls.Add(Panel1);
            Controls.Add(barDockControlLeft);
            Controls.Add(barDockControlRight);
            Controls.Add(barDockControlBottom);
            Controls.Add(barDockControlTop);
            Name = "MainForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = Title;
            ((ISupportInitialize)barManager1).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        // Start-up: the shared objects, the PMS back end, the CM database list, the licence check,
        // then the practice and its user.
        private void MainForm_Load(object sender, EventArgs e)
        {
            Database db = Declares.db;
            CMLibrary.License license = Declares.mylicense;
            BusyStatusvb busy = Declares.sysBusy;
            Declares.myPMS = LoadPMS(CMRegistry.Instance.PMSName);
            if (Declares.myPMS != null)
            {
                Declares.myPMS.CommandInterpreter.Args = My.MyProject.Application.CommandLineArgs;
                // Inbound reports are posted, and their practice chosen, by the back end.
                Declares.db.PostingMgr = Declares.myPMS.Posting;
                Declares.db.PracticeChooser = Declares.myPMS.PracticeChooser;
            }
            CMPrincipal.Logout();

            if (!CheckCMDBList() || !license.GetLicense())
            {
                EndMe();
                return;
            }
            if (ChangePractice(true) != DialogResult.OK)
            {
                EndMe();
                return;
            }
            license.WarnExpire();
            ResetCaption();
        }

        /// <summary>
        /// The back end named by the registry: the class myPMS of the assembly and namespace of that
        /// name (IPMS.PMSName "matches the namespace"). Nothing when that assembly is not there.
        /// </summary>
        internal static PMS.IPMS LoadPMS(string pmsName)
        {
            Assembly assembly;
            try
            {
                assembly = Assembly.Load(pmsName);
            }
            catch (System.IO.IOException)
            {
                return null;
            }
            Type type = assembly.GetType(pmsName + ".myPMS", true, true);
            return (PMS.IPMS)Activator.CreateInstance(type);
        }

        /// <summary>
        /// On the first start the CM database list does not exist yet: it is made in the root data
        /// folder from the program's Data archives and brought to the current schema.
        /// </summary>
        internal static bool CheckCMDBList()
        {
            string root = CMRegistry.Instance.RootDataPath;
            if (System.IO.File.Exists(root + "\\system.ax_"))
                return true;
            return Declares.db.CreateCMDBList(root) && Declares.db.UpgradeDBList();
        }

        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!CloseParts())
            {
                e.Cancel = true;
                return;
            }
            mLogoffTimer.Stop();
            Declares.db.CloseAll();
        }

        /// <summary>Ends the program at once (VB's End) once every panel has closed.</summary>
        private void EndMe()
        {
            if (!CloseParts())
                return;
            mLogoffTimer.Stop();
            Declares.db.CloseAll();
            Microsoft.VisualBasic.CompilerServices.ProjectData.EndApp();
        }

        private void ResetCaption()
        {
            Text = Declares.practice == null ? Title : Title + " - " + Declares.practice.Name;
        }

        /// <summary>The practice to work in, or Nothing when the user cancels; on start-up the last one is offered.</summary>
        private CMPractice ChoosePractice(bool startup)
        {
            CMPracticeSelectForm form = My.MyProject.Forms.CMPracticeSelectForm;
            form.Practices = CMPracticeList.GetList("");
            if (startup)
                form.SelectedId = CMRegistry.Instance.LastPractice;
            else if (Declares.practice != null)
                form.SelectedId = Declares.practice.Id.ToString();
            if (form.ShowDialog(this) != DialogResult.OK || form.Practice == null)
                return null;
            CMRegistry.Instance.SetLastPractice(form.Practice.Id);
            return form.Practice;
        }

        /// <summary>Logs in with the user the command line gave the back end, for that practice.</summary>
        private bool AutoLogin(string practiceName)
        {
            if (Declares.myPMS == null)
                return false;
            PMS.ICommandInterpreter ci = Declares.myPMS.CommandInterpreter;
            if (ci == null || string.IsNullOrEmpty(ci.UserName))
                return false;
            if (!string.IsNullOrEmpty(ci.PracticeName) && string.Compare(ci.PracticeName, practiceName, true) != 0)
                return false;
            PMS.ILogin login = Declares.myPMS[ci.UserName, ci.Password];
            if (!login.IsAuthenticated)
                return false;
            Declares.loginUserName = string.IsNullOrEmpty(Declares.myPMS.UserName) ? ci.UserName : Declares.myPMS.UserName;
            Declares.loginPassword = ci.Password;
            ((CMIdentity)Csla.ApplicationContext.User.Identity).AddRole(login.Roles);
            LoginLabel.Caption = "User: " + Declares.loginUserName.ToUpper();
            LoginLabel.Glyph = My.Resources.Resources.Light_Green_Round_16_n_p8;
            ApplyAuthorizationRules();
            SetAutoLogoff();
            return true;
        }

        /// <summary>The work items need a logged-in user; the open panels are told the user changed.</summary>
        private void ApplyAuthorizationRules()
        {
            var user = Csla.ApplicationContext.User;
            bool loggedIn = user != null && (user.Identity.IsAuthenticated || !string.IsNullOrEmpty(Declares.loginUserName));
            foreach (BarItem item in new BarItem[] { btPreferences, btPractice, btInsurance, btInsuranceEdits, btProviders,
                btReferringProviders, btPINs, btReceivers, btCommunications, btSmartScreens, btEligibility, btEligibilityReceivers,
                btBatchLog, btImplementationGuide, btEditRules })
                item.Enabled = loggedIn;
            if (!loggedIn)
            {
                LoginLabel.Caption = "Not logged in";
                LoginLabel.Glyph = null;
            }
            foreach (WinPart part in Panel1.Controls.OfType<WinPart>())
                part.OnCurrentPrincipalChanged(this, EventArgs.Empty);
        }

        /// <summary>After the practice's idle time the user is logged out (the back end's practice options).</summary>
        private void SetAutoLogoff()
        {
            mLogoffTimer.Stop();
            mLogoffMinutes = 0;
            PMS.IPracticeOptions options = Declares.myPMS?.PracticeOptions;
            if (options == null || !options.AutoLogOff || options.LogOffMin <= 0)
                return;
            mLogoffMinutes = options.LogOffMin;
            mActivity.Last = DateTime.Now;
            mLogoffTimer.Start();
        }

        private void LogoffTimer_Tick(object sender, EventArgs e)
        {
            if ((DateTime.Now - mActivity.Last).TotalMinutes < mLogoffMinutes)
                return;
            mLogoffTimer.Stop();
            if (Logout())
            {
                Declares.loginUserName = "";
                Declares.loginPassword = "";
                ApplyAuthorizationRules();
            }
        }

        // Notes the time of the user's last key or mouse input.
        private sealed class ActivityFilter : IMessageFilter
        {
            public DateTime Last = DateTime.Now;

            public bool PreFilterMessage(ref Message m)
            {
                if ((m.Msg >= 0x100 && m.Msg <= 0x109) || (m.Msg >= 0x200 && m.Msg <= 0x20E))
                    Last = DateTime.Now;
                return false;
            }
        }

        private void ShowWinPart(WinPart part)
        {
            foreach (WinPart other in Panel1.Controls.OfType<WinPart>())
                other.Visible = other == part;
            part.BringToFront();
            part.Focus();
        }

        private void AddWinPart(WinPart part)
        {
            part.CloseWinPart += CloseWinPart;
            part.Dock = DockStyle.Fill;
            Panel1.Controls.Add(part);
            ShowWinPart(part);
        }

        private void CloseWinPart(object sender, EventArgs e)
        {
            var part = (WinPart)sender;
            part.CloseWinPart -= CloseWinPart;
            Panel1.Controls.Remove(part);
            part.Dispose();
            WinPart next = Panel1.Controls.OfType<WinPart>().FirstOrDefault();
            if (next != null)
                ShowWinPart(next);
        }

        /// <summary>Closes every panel; False when one of them stays open (unsaved changes kept).</summary>
        private bool CloseParts()
        {
            foreach (WinPart part in Panel1.Controls.OfType<WinPart>().ToList())
            {
                ShowWinPart(part);
                if (part.CancelClose())
                    return false;
                CloseWinPart(part, EventArgs.Empty);
            }
            return true;
        }
    }
}
