/*
 * Runs a hidden window that installs a Windows service and its diagnostic program in a single
 * pass, then closes the application. The constructor hides the window and opens a log in the temp
 * directory. Window_Loaded then does all the work in order: it stops the service and kills
 * diagnostic processes, empties or creates the target folder under Program Files, and extracts the
 * embedded components into it. It next installs the service with installutil if it is missing,
 * adds firewall entries, replaces the Start Menu shortcut, writes a registry timestamp and starts
 * the service. Most steps log a failure and carry on rather than stopping setup.
 */
using System;
using System.Linq;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Yaulw.File;
using Yaulw.Environment;
using Yaulw.ProcessService;
using CALVEZAMobile.Properties;
using Microsoft.Win32;
using System.Windows;
using Yaulw.Registry;
using Yaulw.Installer;
using Yaulw.Process;
using Yaulw.WPF;

namespace CALVEZAMobile
{
    /// <summary>
    /// Interaction logic for HiddenMainWindow.xaml
    /// </summary>
    public partial class HiddenMainWindow : Window
    {
        #region Constants

        /// <summary>
        /// This Registry value indicates the Setup.exe was already run on this machine, so next run will no longer perform "Initial Setup" functions.
        /// </summary>
        internal const string LOCAL_MACHINE_SUBKEY = @"Software\CALVEZAMobile";
        /// <summary>
        /// The value name written under the subkey above; near the end of setup it is set to the
        /// current date and time.
        /// </summary>
        internal const string LOCAL_MACHINE_INITIALSETUPDT = @"InitialSetup";

        #endregion

        #region Member Variables

        /// <summary>
        /// The Window handler that keeps this Window hidden in the Alt+Tab list.
        /// It can even pop this window up in Alt+Tab, most importantly it pops up "Close Window" in the Taskbar :) 
        /// So that user can exit the window by right clicking the Taskbar.
        /// </summary>
        private KeepHidden _keepHidden;

        /// <summary>
        /// Created in the constructor to write into the user's temp directory; each step of
        /// Window_Loaded reports its outcome through it.
        /// </summary>
        private LoggerQuick log;

        #endregion

        #region Constructors
        public HiddenMainWindow()
        {
            InitializeComponent();
            _keepHidden = new KeepHidden(this);

            string tempPath = System.IO.Path.GetTempPath();
            log = new LoggerQuick("CALVEZAMobile", true, tempPath); 
            
            // Shows the window through the helper, so it stays hidden; showing it is what later
            // raises Loaded, which runs setup.
            _keepHidden.Show();
        }
        #endregion

        /// <summary>
        /// Performs the whole setup and then shuts down. The service is stopped and diagnostic
        /// processes killed first, so the files they hold can be deleted and overwritten further
        /// down.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            string strOutput = "";
            log.Info("***** Setup for '{0}' started at '{1}' *****", "SynoLin CALVEZA Mobile Api Server", System.DateTime.Now.ToString());
            bool bval;

            // Stop Service
            bval = Common.StopService("SynoLin CALVEZA Mobile Api Server", 120);
            if (bval == true) { log.Info("Stopping {0} Succeeded", "SynoLin CALVEZA Mobile Api Server"); } else { log.Info("Stopping {0} Failed", "SynoLin CALVEZA Mobile Api Server"); }
            // Every matching diagnostic process is killed one by one, and the result is logged
            // with its PID; a failed kill is logged as an error but does not stop setup.
            Process [] procInitialSetup = ProcessW.AllRunningProcessesOf("DiagnoseMobile", false, true);
            foreach (Process p in procInitialSetup)
            {
                log.Info("Killing Diagnose Mobile .exe PID:{0}",p.Id);
                bval = PStarter.KillProcess((uint)p.Id, false, 10);
                if (bval == true) { log.Info("Killing Diagnose Mobile Succeeded .exe PID:{0}", p.Id); } else { log.Error("Killing Diagnose Mobile Failed .exe PID:{0}",p.Id); }
            }

            // Now copy the components into the Application Directory
            string installDir = Common.GetProgramFilesPathOnSystemWithEndSlash();
            string targetDir = installDir + "SynoLin Mobile Api";
            // A missing folder is created. An existing one has only its top-level files deleted,
            // and subfolders stay. A file that cannot be deleted is logged and skipped, and
            // extraction below then writes over that path.
            if (!Directory.Exists(targetDir))
            {
                log.Info("Creating Directory '{0}'",targetDir);
                Directory.CreateDirectory(targetDir);
            }
            else
            { // Delete all files in directory first --- lousy method
                DirectoryInfo diTarget = new DirectoryInfo(targetDir);
                FileInfo[] fis = diTarget.GetFiles();
                foreach (FileInfo fi in fis)
                {
                    try
                    {
                        fi.Delete(); log.Info("Deleting File '{0}' succeeded", fi.Name);
                    }
                    catch (Exception)
                    {
                        log.Error("Deleting File '{0}' failed", fi.Name);
                    }
                }
            }

            string[] manifestResourceStrings = Assembly.GetExecutingAssembly().GetManifestResourceNames();
            foreach (string resName in manifestResourceStrings)
            {
                // Only resources whose name contains "Components." are extracted, and the text
                // after its first occurrence becomes the file name. For example,
                // "X.Components.Tool.dll" is written to targetDir\Tool.dll.
                int iPos = resName.IndexOf("Components.");
                if (iPos != -1)
                {
                    Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resName);
                    if (stream != null)
                    {
                        string fileOut = resName.Substring(iPos + "Components.".Length);
                        string fileOutPath = targetDir + @"\" + fileOut;
                        bval = Common.ExtractResourceStreamToFile(stream, fileOutPath, true);
                        if (bval == true) { log.Info("Extracting Resource '{0}' succeeded", resName); }
                        else { log.Info("Extracting Resource '{0}' failed", resName); }
                    }
                }
            }

            // Install and start service

            bval = Yaulw.Installer.Common.ServiceExists("SynoLin CALVEZA Mobile Api Server");
            // The service executable is registered with the .NET Framework installutil only when
            // the service does not yet exist. If the tool cannot be found, installing is skipped
            // without any log entry.
            if (!bval)
            {
                log.Info("Service {0} does not exist", "SynoLin CALVEZA Mobile Api Server");
                string netUtilFile = Yaulw.Installer.Common.GetNetFrameworkUtilFileNameNPathFile("installutil.exe");
                if (!string.IsNullOrEmpty(netUtilFile))
                {
                    strOutput = Yaulw.Installer.Common.RunCmdLine(netUtilFile + " \"" + targetDir + "\\DalledexServer.CALVEZA.exe\" /LogToConsole=true /LogFile=");
                    // Success is judged only by the word "failed" being absent from the tool's
                    // output, and the full output is logged either way.
                    if (strOutput.Contains("failed")) { this.log.Error("Service Install Error:");this.log.Error(strOutput); }
                    else { this.log.Info("Service Install Success:"); this.log.Info(strOutput); }
                }
            }
            else
            {
                log.Info("Service {0} already exists", "SynoLin CALVEZA Mobile Api Server");
            }

            // see the failsafe at https://microsoft.public.dotnet.framework.interop.narkive.com/tz7Gsdti/invoking-netsh-exe-from-a-windows-service-redux
            strOutput = Yaulw.Installer.Common.RunCmdLine(string.Format("netsh firewall add allowedprogram \"{0}\" \"{1}\" ENABLE ALL", targetDir + "\\DalledexServer.CALVEZA.exe", "Dalledex.CALVEZA.Mobile"));
            // Output counts as success if it contains any of three phrases. The last one,
            // reporting that the firewall service is not started, is accepted rather than logged
            // as an error.
            bval = strOutput.Contains("successfully") || strOutput.Contains("Ok.") || strOutput.Contains("The service has not been started");
            if (bval) { this.log.Info("Adding Firewall Rule1 Success:{0}", strOutput); }
            else { this.log.Error("Adding Firewall Rule1 Error:{0}", strOutput); }
            strOutput = Yaulw.Installer.Common.RunCmdLine(string.Format("netsh firewall add allowedprogram \"{0}\" \"{1}\" ENABLE ALL", targetDir + "\\DiagnoseMobile.exe", "DiagnoseMobile"));
            bval = strOutput.Contains("successfully") || strOutput.Contains("Ok.") || strOutput.Contains("The service has not been started");
            if (bval) { this.log.Info("Adding Firewall Rule2 Success:{0}", strOutput); }
            else { this.log.Error("Adding Firewall Rule2 Error:{0}", strOutput); }
            // Opens a fixed TCP port under the same entry name as the server executable's program
            // rule above.
            strOutput = Yaulw.Installer.Common.RunCmdLine("netsh firewall set portopening tcp 1945 Dalledex.CALVEZA.Mobile ENABLE ALL");
            bval = strOutput.Contains("successfully") || strOutput.Contains("Ok.") || strOutput.Contains("The service has not been started");
            if (bval) { this.log.Info("Adding Firewall Rule3 Success:{0}", strOutput); }
            else { this.log.Error("Adding Firewall Rule3 Error:{0}", strOutput); }


            // Create Start Menu Program -- make it short because CALVEZA customers only have 260 file size limitation for directory

            string diagnoseExe = string.Empty;
            // The shortcut target is the diagnostic executable just extracted into the target
            // folder.
            diagnoseExe = targetDir + "\\DiagnoseMobile.exe";

            // New Path
            var startFolder = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu);

            // Delete old shortcut
            if (File.Exists(startFolder + "\\DiagnoseMobile.lnk"))
            {
                // Removes a shortcut with the unspaced name before one with the spaced name is
                // created, so only the new one remains.
                File.Delete(startFolder + "\\DiagnoseMobile.lnk");
            }
            
            // The registry timestamp that follows is written before the service start is
            // attempted, so it is set even when starting fails.
            Common.CreateFileShortcut(diagnoseExe, startFolder + "\\Diagnose Mobile.lnk");

            // Mark the Initial Appdata directory completed, signaling Setup.exe completed, thus next time it runs it does nothing
            RegKey.SetKey(
                HKEYRoot.LocalMachine,
                LOCAL_MACHINE_SUBKEY,
                LOCAL_MACHINE_INITIALSETUPDT,
                System.DateTime.Now);

            // Start the service
            bval = Common.StartService("SynoLin CALVEZA Mobile Api Server");
            if (bval == true) { log.Info("Starting {0} Succeeded", "SynoLin CALVEZA Mobile Api Server"); } else { log.Info("Starting {0} Failed", "SynoLin CALVEZA Mobile Api Server"); }
                
            // Ends the application once all steps have run, because the window has no other
            // purpose.
            Application.Current.Shutdown();
            return;
        }
    } // endof class HiddenMainWindow

} // namespace
