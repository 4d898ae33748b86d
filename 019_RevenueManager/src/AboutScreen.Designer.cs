using System;
using System.Drawing;
using System.Windows.Forms;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;
namespace RevenueManager
{
	[DesignerGenerated()]
	public sealed partial class AboutScreen : System.Windows.Forms.Form
	{
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null) {
					components.Dispose();
				}
			} finally {
				base.Dispose(disposing);
			}
		}
		
		private IContainer components;
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutScreen));
			this.MainLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.Copyright = new DevExpress.XtraEditors.LabelControl();
			this.Version = new DevExpress.XtraEditors.LabelControl();
			this.ApplicationTitle = new DevExpress.XtraEditors.LabelControl();
			this.MainLayoutPanel.SuspendLayout();
			this.Panel1.SuspendLayout();
			this.SuspendLayout();
			//
			//MainLayoutPanel
			//
			this.MainLayoutPanel.BackgroundImage = (Image)resources.GetObject("MainLayoutPanel.BackgroundImage");
			this.MainLayoutPanel.BackgroundImageLayout = ImageLayout.None;
			this.MainLayoutPanel.ColumnCount = 2;
			this.MainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 381f));
			this.MainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 8f));
			this.MainLayoutPanel.Controls.Add(this.Panel1, 1, 1);
			this.MainLayoutPanel.Dock = DockStyle.Fill;
			this.MainLayoutPanel.Location = new Point(0, 0);
			this.MainLayoutPanel.Name = "MainLayoutPanel";
			this.MainLayoutPanel.RowCount = 2;
			this.MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 205f));
			this.MainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 10f));
			this.MainLayoutPanel.Size = new Size(640, 405);
			this.MainLayoutPanel.TabIndex = 0;
			//
			//Panel1
			//
			this.Panel1.BackColor = Color.Transparent;
			this.Panel1.Controls.Add(this.Copyright);
			this.Panel1.Controls.Add(this.Version);
			this.Panel1.Controls.Add(this.ApplicationTitle);
			this.Panel1.Location = new Point(384, 208);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new Size(202, 158);
			this.Panel1.TabIndex = 0;
			//
			//Copyright
			//
			this.Copyright.Appearance.ForeColor = Color.Black;
			this.Copyright.Appearance.Options.UseForeColor = true;
			this.Copyright.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.Copyright.Location = new Point(3, 96);
			this.Copyright.Name = "Copyright";
			this.Copyright.Size = new Size(196, 13);
			this.Copyright.TabIndex = 2;
			this.Copyright.Text = "Copyright";
			//
			//Version
			//
			this.Version.Appearance.Font = new Font("Tahoma", 9f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.Version.Appearance.ForeColor = Color.Black;
			this.Version.Appearance.Options.UseFont = true;
			this.Version.Appearance.Options.UseForeColor = true;
			this.Version.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.Version.Location = new Point(3, 76);
			this.Version.Name = "Version";
			this.Version.Size = new Size(196, 14);
			this.Version.TabIndex = 1;
			this.Version.Text = "Version";
			//
			//ApplicationTitle
			//
			this.ApplicationTitle.Appearance.Font = new Font("Tahoma", 12f, FontStyle.Bold, GraphicsUnit.Point, 0);
			this.ApplicationTitle.Appearance.ForeColor = Color.Black;
			this.ApplicationTitle.Appearance.Options.UseFont = true;
			this.ApplicationTitle.Appearance.Options.UseForeColor = true;
			this.ApplicationTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
			this.ApplicationTitle.Location = new Point(3, 51);
			this.ApplicationTitle.Name = "ApplicationTitle";
			this.ApplicationTitle.Size = new Size(196, 19);
			this.ApplicationTitle.TabIndex = 0;
			this.ApplicationTitle.Text = "Application Title";
			//
			//AboutScreen
			//
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(640, 405);
			this.ControlBox = false;
			this.Controls.Add(this.MainLayoutPanel);
			this.FormBorderStyle = FormBorderStyle.None;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AboutScreen";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.MainLayoutPanel.ResumeLayout(false);
			this.Panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		internal TableLayoutPanel MainLayoutPanel {
			[DebuggerNonUserCode()]
			get { return _MainLayoutPanel; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode()]
			set {
				EventHandler handler = this.MainLayoutPanel_Click;
				if (_MainLayoutPanel != null) {
					_MainLayoutPanel.Click -= handler;
				}
				_MainLayoutPanel = value;
				if (_MainLayoutPanel != null) {
					_MainLayoutPanel.Click += handler;
				}
			}
		}
		private TableLayoutPanel _MainLayoutPanel;
		internal Panel Panel1 {
			[DebuggerNonUserCode()]
			get { return _Panel1; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode()]
			set { _Panel1 = value; }
		}
		private Panel _Panel1;
		internal DevExpress.XtraEditors.LabelControl Version {
			[DebuggerNonUserCode()]
			get { return _Version; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode()]
			set { _Version = value; }
		}
		private DevExpress.XtraEditors.LabelControl _Version;
		internal DevExpress.XtraEditors.LabelControl ApplicationTitle {
			[DebuggerNonUserCode()]
			get { return _ApplicationTitle; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode()]
			set { _ApplicationTitle = value; }
		}
		private DevExpress.XtraEditors.LabelControl _ApplicationTitle;
		internal DevExpress.XtraEditors.LabelControl Copyright {
			[DebuggerNonUserCode()]
			get { return _Copyright; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			[DebuggerNonUserCode()]
			set { _Copyright = value; }
		}
		private DevExpress.XtraEditors.LabelControl _Copyright;
	}
}
