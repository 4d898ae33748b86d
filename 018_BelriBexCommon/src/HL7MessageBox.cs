using System.Windows.Forms;

namespace BelriBex.Common
{
    /// <summary>
    /// The message box of the HL7 tools.
    /// </summary>
    public static class HL7MessageBox
    {
        public static DialogResult Show(string text)
        {
            return MessageBox.Show(text, Resource.HL7, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
