/*
 * Handles the main form's ribbon button clicks. Most panel buttons first search Panel1's controls
 * for an editor of the matching type and show it if one exists. Otherwise they create one inside a
 * busy status, give it the button's glyph and add it with AddWinPart. The other buttons open modal
 * dialogs, display the registration server URL, or send a test eligibility request built from four
 * command-line arguments.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using CMLibrary;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using RCMIntegration;
using CMLibrary.RegWeb;
using PMS;

namespace RevenueManager
{
    public partial class MainForm : XtraForm
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btEligibility_ItemClick(object sender, ItemClickEventArgs e)
        {
            // The loop returns at the first matching control, so this handler never adds a second
            // appointment editor while one is already in the panel.
            foreach (object control in Panel1.Controls)
            {
                if (control is IAppointmentEditor)
                {
                    ShowWinPart((WinPart)control);
                    return;
                }
            }
            using (var busy = new StatusBusy("Opening winpart"))
            {
                // The editor comes from the shared PMS object and must be a WinPart for this cast
                // to succeed.
                var eli = (WinPart)Declares.myPMS.AppointmentEditor;
                // The panel shows the same icon as the button that opened it.
                eli.Glyph = btEligibility.Glyph;
                AddWinPart(eli);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btSubInfo_ItemClick(object sender, ItemClickEventArgs e)
        {
            var si = new SubViewer();
            si.ShowDialog();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btBatchLog_ItemClick(object sender, ItemClickEventArgs e)
        {
            foreach (object control in Panel1.Controls)
            {
                // Batch log editors are found by their concrete class, while the other two panels
                // are found by interface.
                if (control is BatchLogEditor)
                {
                    ShowWinPart((WinPart)control);
                    return;
                }
            }
            using (var busy = new StatusBusy("Opening winpart"))
            {
                // Unlike the other two panels, this editor is constructed here rather than
                // obtained from the PMS object.
                var eli = new BatchLogEditor();
                eli.Glyph = btBatchLog.Glyph;
                AddWinPart(eli);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btEligibilityReceivers_ItemClick(object sender, ItemClickEventArgs e)
        {
            foreach (object control in Panel1.Controls)
            {
                if (control is IPayerEligibilityEditor)
                {
                    ShowWinPart((WinPart)control);
                    return;
                }
            }
            using (var busy = new StatusBusy("Opening winpart"))
            {
                var eli = (WinPart)Declares.myPMS.PayerEligibilityEditor;
                eli.Glyph = btEligibilityReceivers.Glyph;
                AddWinPart(eli);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btEligTest_ItemClick(object sender, ItemClickEventArgs e)
        {
            // Exactly four arguments are needed; any other count falls through to the usage
            // message at the end of this method.
            if (Declares.myPMS.CommandInterpreter.Args.Count == 4)
            {
                // The four arguments are passed in the order shown in the usage message: policy or
                // tax ID, NPI, payer ID, then first service date. The boolean result picks which
                // message box appears.
                if (Integrator.EV_SendRequest(Declares.practice.PMSID, 13, "", 0, "test001", false, Declares.myPMS.CommandInterpreter.Args[0],
                    Declares.myPMS.CommandInterpreter.Args[1], Declares.myPMS.CommandInterpreter.Args[2], Declares.myPMS.CommandInterpreter.Args[3]))
                {
                    MessageBox.Show("Successfully sent");
                }
                else
                {
                    MessageBox.Show("Failed to send");
                }
            }
            else
            {
                MessageBox.Show("test001 requires:\r\n\r\n<Policy/TaxID>, <NPI>, <Payer ID>, <First Service date - YYYYMMDD>");
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btResetPassword_ItemClick(object sender, ItemClickEventArgs e)
        {
            var frm = new PasswordDialog();
            frm.ShowDialog();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btImportConnection_ItemClick(object sender, ItemClickEventArgs e)
        {
            var dlg = Declares.myPMS.VarConImporter;
            dlg.ShowDialog();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btExportConnection_ItemClick(object sender, ItemClickEventArgs e)
        {
            var dlg = Declares.myPMS.VarConExporter;
            dlg.ShowDialog();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MainForm_Shown(object sender, EventArgs e)
        {
            // Activate brings the form to the foreground once it is first displayed.
            Activate();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void btRegServerURL_ItemClick(object sender, ItemClickEventArgs e)
        {
            var frmActivation = new Activation();
            // The Activation form is created only to read its Url and is never shown itself.
            DevExpress.XtraEditors.XtraMessageBox.Show(frmActivation.Url, "Current Registration Server URL");
        }
    }
}
