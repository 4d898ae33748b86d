namespace RevenueManager
{
	public partial class AboutScreen : System.Windows.Forms.Form
	{
		public AboutScreen()
		{
			Load += SplashScreen_Load;
			Activated += SplashScreen_Activated;
			Click += SplashScreen_Click;
			InitializeComponent();
			// BackColor and TransparencyKey are set to the same colour after InitializeComponent,
			// so every uncovered fuchsia pixel shows through and only the bitmap and labels stay
			// visible.
			BackColor = System.Drawing.Color.Fuchsia;
			this.TransparencyKey = System.Drawing.Color.Fuchsia;
		}

		#region "SplashScreen"

		private void SplashScreen_Activated(object sender, System.EventArgs e)
		{
		}

		private void SplashScreen_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void SplashScreen_Load(object sender, System.EventArgs e)
		{
			// An empty or null assembly title falls back to the assembly name without its
			// extension.
			if (!string.IsNullOrEmpty(RevenueManager.My.MyProject.Application.Info.Title)) {
				ApplicationTitle.Text = RevenueManager.My.MyProject.Application.Info.Title;
			} else {
				ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(RevenueManager.My.MyProject.Application.Info.AssemblyName);
			}

			string exe = System.IO.Path.Combine(CMLibrary.CMRegistry.Instance.ProgramFolder, "REVZOptimize.exe");
			System.Diagnostics.FileVersionInfo vi = System.Diagnostics.FileVersionInfo.GetVersionInfo(exe);

			string PMSVersion = CMLibrary.CMRegistry.Instance.PMSVersion;
            // If the PMS version matches any of the first four types, it is grouped as "OTHERPMS".
            // The next four types are grouped as "LY". Any other value goes to GetMinorVersionPart
            // unchanged.
            if ((CMLibrary.CMRegistry.Instance.PMSVersion == CMLibrary.CMRegistry.PmsType.HSISQL3)
				| (CMLibrary.CMRegistry.Instance.PMSVersion == CMLibrary.CMRegistry.PmsType.LNKQLFO3OLE)
				| (CMLibrary.CMRegistry.Instance.PMSVersion == CMLibrary.CMRegistry.PmsType.LNKQL4X)
				| (CMLibrary.CMRegistry.Instance.PMSVersion == "PMS_TYPE_A")) {
				PMSVersion = "OTHERPMS";

			} else if ((CMLibrary.CMRegistry.Instance.PMSVersion == CMLibrary.CMRegistry.PmsType.LY14)
				| (CMLibrary.CMRegistry.Instance.PMSVersion == CMLibrary.CMRegistry.PmsType.LORVOMEX)
				| (CMLibrary.CMRegistry.Instance.PMSVersion == "PMS_TYPE_B")
				| (CMLibrary.CMRegistry.Instance.PMSVersion == "PMS_TYPE_C")) {
				PMSVersion = "LY";
			}

			string PMSVersionPart = CMLibrary.Utilities.GetMinorVersionPart(PMSVersion, CMLibrary.CMRegistry.Instance.PMSName);

			// The label's current text serves as the format template. Index 0 is the exe's major
			// file version, 1 the PMS part, 2 the build and 3 the private part.
			Version.Text = string.Format(Version.Text, vi.FileMajorPart, PMSVersionPart, vi.FileBuildPart, vi.FilePrivatePart);
			Copyright.Text = RevenueManager.My.MyProject.Application.Info.Copyright;
			MainLayoutPanel.BackgroundImage = System.Drawing.Image.FromFile(CMLibrary.CMRegistry.Instance.ProgramFolder + "\\AdvanceForm.bmp");
		}
        #endregion
        #region Event handlers
        private void MainLayoutPanel_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		private void DetailsLayoutPanel_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		private void ApplicationTitle_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		private void Copyright_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		private void Version_Click(object sender, System.EventArgs e)
		{
			Close();
		}
        #endregion
    }

}
