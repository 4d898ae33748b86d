// The glyphs the program's code names (the designer file and its images were not in the tree):
// blank placeholder images, embedded as RevenueManager.My.Resources.<name>.png.
using System.Drawing;
using System.IO;

namespace RevenueManager.My.Resources
{
    internal static class Resources
    {
        /// <summary>The status-bar glyph of a logged-in user.</summary>
        internal static Bitmap Light_Green_Round_16_n_p8
        {
            get { return Glyph("Light_Green_Round_16_n_p8"); }
        }

        private static Bitmap Glyph(string name)
        {
            using (Stream s = typeof(Resources).Assembly.GetManifestResourceStream("RevenueManager.My.Resources." + name + ".png"))
            using (var image = new Bitmap(s))
                return new Bitmap(image);
        }
    }
}
