// The forms of My.Forms that nothing in the tree opens or names beyond My.Forms (missing from the
// tree): each is only a titled window.
using System.Windows.Forms;

namespace RevenueManager
{
    public class ConnectionChooser : Form
    {
        public ConnectionChooser()
        {
            Text = "Choose Connection";
        }
    }

    public class fmByPass : Form
    {
        public fmByPass()
        {
            Text = "Bypass";
        }
    }

    public class NewSplash : Form
    {
        public NewSplash()
        {
            Text = "Revenue Manager";
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
        }
    }
}
