using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace RevenueManager
{
    public partial class MainForm : DevExpress.XtraEditors.XtraForm
	{

        private void btLogin_ItemClick_1(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            if (CMLibrary.Declares.practice is null)
            {
                Logout();
                if (ChangePractice(false) == DialogResult.OK)
                    return;

                EndMe();
            }

            // logout
            if (!Logout())
                return;

            // login
            var r = Login();
            if (r == DialogResult.OK)
                return;

            if (r == DialogResult.Cancel)
            {
                EndMe();
                return;
            }

            if (r == DialogResult.Retry)
            {
                if (ChangePractice(false) == DialogResult.OK)
                    return;
                EndMe();
            }
        }

        // Process a login. Returns OK or Cancel depending on whether the login succeeded.
        // If the login failed the user is returned to the login form.
        private DialogResult Login()
        {
            while (true)
            {
                var dr = My.MyProject.Forms.LoginForm.ShowDialog();

                // check for cancel by user
                if (dr != DialogResult.OK)
                    return dr;

                // get the current user
                mUser = (CMLibrary.Security.CMPrincipal)Csla.ApplicationContext.User;

                // if already cached, nothing more to do
                if (mUser.Identity.IsAuthenticated)
                {
                    // save the username and password
                    CMLibrary.Declares.loginUserName = My.MyProject.Forms.LoginForm.UsernameTextBox.Text;
                    CMLibrary.Declares.loginPassword = My.MyProject.Forms.LoginForm.PasswordTextBox.Text;
                    // ensure the login caption is correct

                    LoginLabel.Caption = "User: " + mUser.Identity.Name.ToUpper();
                    LoginLabel.Glyph = global::RevenueManager.My.Resources.Resources.Light_Green_Round_16_n_p8;
                    ApplyAuthorizationRules();

                    btSupportMenu.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                    btSubInfo.Enabled = false;
                    if (CMLibrary.Declares.loginUserName == "Administrator")
                    {
                        btSupportMenu.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                        btSubInfo.Enabled = true;
                    }

                    return DialogResult.OK;
                }

                PMS.ILogin loginInfo = CMLibrary.Declares.myPMS[My.MyProject.Forms.LoginForm.UsernameTextBox.Text, My.MyProject.Forms.LoginForm.PasswordTextBox.Text];
                if (loginInfo.IsAuthenticated)
                {
                    CMLibrary.Declares.loginUserName = My.MyProject.Forms.LoginForm.UsernameTextBox.Text;
                    if (!string.IsNullOrEmpty(CMLibrary.Declares.myPMS.UserName))
                        CMLibrary.Declares.loginUserName = CMLibrary.Declares.myPMS.UserName;
                    CMLibrary.Declares.loginPassword = My.MyProject.Forms.LoginForm.PasswordTextBox.Text;
                    CMLibrary.Security.CMIdentity id = (CMLibrary.Security.CMIdentity)Csla.ApplicationContext.User.Identity;
                    id.AddRole(loginInfo.Roles);
                    LoginLabel.Caption = "User: " + CMLibrary.Declares.loginUserName.ToUpper();
                    LoginLabel.Glyph = global::RevenueManager.My.Resources.Resources.Light_Green_Round_16_n_p8;
                    ApplyAuthorizationRules();
                    SetAutoLogoff();
                    return DialogResult.OK;
                }

                CMLibrary.Declares.loginUserName = "";
                CMLibrary.Declares.loginPassword = "";
                var ddr = DevExpress.XtraEditors.XtraMessageBox.Show(@"Your PIN could not be authenticated. Please enter your PIN again, or click Cancel to EXIT the program.", @"Login failed", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation);

                // check for cancel by user
                if (ddr == DialogResult.Cancel)
                    return DialogResult.Cancel;
            }
        }

        // Logout. Returns FALSE if a part prevent form closing due to
        // unsaved user changes.
        private bool Logout()
        {
            if (!CloseParts())
                return false;

            // logout the user
            CMLibrary.Security.CMPrincipal.Logout();
            return true;
        }

        private void btChangePractice_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            CMLibrary.CMPractice @pr = ChoosePractice(false);
            if (@pr is null)
                return;

            if (@pr.PMSID == CMLibrary.Declares.practice.PMSID)
                return;

            if (Logout())
            {
                var r = ChangePractice(false, true, @pr);
                if (r == DialogResult.Cancel)
                {
                    // user cancelled
                    EndMe();
                }
            }

            ResetCaption();
        }

        // Change the current practice. This includes turning off the current practice,
        // selecting a new practice, and logging back in for the new practice.
        private DialogResult ChangePractice(bool startup)
        {
            return ChangePractice(startup, false, null);
        }

        private DialogResult ChangePractice(bool startup, bool fromMenu, CMLibrary.CMPractice chosenPractice)
        {
            while (true)
            {
                // null chosen practice means select new practice else use the existing one
                if (chosenPractice is null)
                {
                    // get the practice
                    CMLibrary.Declares.practice = ChoosePractice(startup);
                }
                else
                {
                    CMLibrary.Declares.practice = chosenPractice;
                }
                startup = false;
                chosenPractice = null;
                if (CMLibrary.Declares.practice is null)
                {
                    // bail
                    EndMe();
                    return DialogResult.Cancel;
                }
                else
                {
                    // do any switch necessary
                    CMLibrary.Declares.db.CloseCurrentPractice();
                    if (CMLibrary.Utilities.CheckPracticeEnvironment())
                    {
                        bool getUserPass = false;

                        // check whether auto-login
                        if (fromMenu == true)
                        {
                            // fromMenu
                            getUserPass = true;
                        }
                        else if (AutoLogin(CMLibrary.Declares.practice.Name) == false)
                        {
                            // not fromMenu and not AutoLogin
                            getUserPass = true;
                        }

                        if (getUserPass == true)
                        {
                            // perform a login
                            var r = Login();
                            if (r == DialogResult.OK)
                                return DialogResult.OK; // success
                            if (r == DialogResult.Cancel)
                                return r; // cancelled
                                          // otherwise loop
                        }
                        else
                        {
                            // success
                            return DialogResult.OK;
                        }
                    }
                }
            }
        }

        private void btExit_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            EndMe();
        }

        private void btPreferences_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IPracticeOptionsEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            // check read-only state
            if (!CMLibrary.CMPractice.CanEditObject())
            {
                DevExpress.XtraEditors.XtraMessageBox.Show("You can not edit practice because you do not have permission to View, Edit or Create practice.", "Permission");
                return;
            }

            using (var b = new CMLibrary.StatusBusy("Starting Practice Options Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.PracticeOptionsEditor;
                newWin.Glyph = btPreferences.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btPractice_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IPracticeEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            // check read-only state
            if (!CMLibrary.CMPractice.CanEditObject())
            {
                DevExpress.XtraEditors.XtraMessageBox.Show("You can not edit practice because you do not have permission to View, Edit or Create practice.", "Permission");
                return;
            }


            using (var b = new CMLibrary.StatusBusy("Starting Practice Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.PracticeEditor;
                newWin.Glyph = btPractice.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btInsurance_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IPayerEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Payer Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.PayerEditor;
                newWin.Glyph = btInsurance.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btInsuranceEdits_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            if (CMLibrary.Declares.mylicense.SubscriptionExpired())
            {
                string reason = "Your subscription has expired;" + "please contact support to renew and restore your service.";
                DevExpress.XtraEditors.XtraMessageBox.Show(reason);
            }

            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IPayerEditsEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Payer Edits Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.PayerEditsEditor;
                newWin.Glyph = btInsuranceEdits.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btProviders_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IProviderEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Provider Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.ProviderEditor;
                newWin.Glyph = btProviders.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btReferringProviders_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IReferringProviderEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Referring Provider Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.ReferringProviderEditor;
                newWin.Glyph = btReferringProviders.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btPINs_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IPINEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting ReceiverID Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.PINEditor;
                newWin.Glyph = btPINs.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btReceivers_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.IReceiverEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting ReceiverID Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.ReceiverEditor;
                newWin.Glyph = btReceivers.Glyph;
                AddWinPart(newWin);
            }
        }

        // guides
        private void btImplementationGuide_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is ImpGuide.IGuideEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Guide Editor"))
            {
                var newWin = new ImpGuide.IGuideEditor();
                newWin.Glyph = btImplementationGuide.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btEditRules_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is ImpGuide.RulesEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Guide Editor"))
            {
                var newWin = new ImpGuide.RulesEditor();
                newWin.Glyph = btEditRules.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btCommunications_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.ISessionsEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Communications Editor"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.SessionsEditor;
                newWin.Glyph = btCommunications.Glyph;
                AddWinPart(newWin);
            }
        }

        private void btSmartScreens_ItemClick(System.Object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            // Check to see if the user has the correct rights to get to the Smart Screens.
            if (!Csla.ApplicationContext.User.IsInRole("rcmadministrator") && !Csla.ApplicationContext.User.IsInRole("rcmuser"))
            {
                DevExpress.XtraEditors.XtraMessageBox.Show("You are not authorized to work on Smart Screens.");
                return;
            }

            foreach (Control itm in Panel1.Controls)
            {
                if (itm is PMS.ISmartScreenEditor)
                {
                    ShowWinPart((CMLibrary.WinPart)itm);
                    return;
                }
            }

            using (var b = new CMLibrary.StatusBusy("Starting Smart Screens"))
            {
                var newWin = (CMLibrary.WinPart)CMLibrary.Declares.myPMS.SmartScreenEditor;
                newWin.Glyph = btSmartScreens.Glyph;
                AddWinPart(newWin);
            }
        }
    }
}
