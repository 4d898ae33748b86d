// Stand-in for Yaulw.WPF: KeepHidden shows a window that stays out of sight (no size, off the screen,
// not activated) while it keeps its taskbar entry, so the user can still close it there.
using System.Windows;

namespace Yaulw.WPF
{
	public class KeepHidden
	{
		readonly Window window;

		public KeepHidden(Window window) { this.window = window; }

		public void Show()
		{
			window.WindowStyle = WindowStyle.None;
			window.ResizeMode = ResizeMode.NoResize;
			window.ShowActivated = false;
			window.Width = 0;
			window.Height = 0;
			window.Left = -10000;
			window.Top = -10000;
			window.Show();
		}
	}
}
