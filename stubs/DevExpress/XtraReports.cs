// Stand-in for DevExpress.XtraReports.UI: a report of bands holding labels, printed through a
// Windows Forms PrintDocument and shown in a print preview. Detail bands repeat for each row
// of DataSource; a label bound to a field shows that field's value. Sizes are in hundredths of an
// inch, as the print graphics measure them. Written for this program from its callers.
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraReports.UI
{
    public class XtraReport : Component
    {
        private object[] _rows;
        private int _next;

        public bool Landscape { get; set; }
        public object DataSource { get; set; }
        public DXCollection<Band> Bands { get; } = new DXCollection<Band>();

        // Shows the pages in a PrintPreviewDialog. That dialog needs an installed printer; without
        // one (as under Mono with no CUPS printer) the same pages are drawn on bitmaps and shown.
        public void ShowPreview()
        {
            IList rows = DataSource != null ? ListBindingHelper.GetList(DataSource) as IList : null;
            _rows = rows != null ? rows.Cast<object>().ToArray() : new object[] { null };
            using (var document = new PrintDocument())
            {
                document.DefaultPageSettings.Landscape = Landscape;
                document.BeginPrint += (s, e) => _next = 0;
                document.PrintPage += (s, e) => e.HasMorePages = PrintPage(e.Graphics, e.MarginBounds);
                if (document.PrinterSettings.IsValid)
                {
                    using (var dialog = new PrintPreviewDialog { Document = document, WindowState = FormWindowState.Maximized })
                        dialog.ShowDialog();
                }
                else
                {
                    ShowPages();
                }
            }
        }

        // Prints the rows from _next that fit in bounds; true while rows are left for another page.
        private bool PrintPage(Graphics graphics, Rectangle bounds)
        {
            float y = bounds.Top;
            for (; _next < _rows.Length; _next++)
            {
                float height = Bands.OfType<DetailBand>().Sum(b => b.Measure(graphics, _rows[_next]));
                if (y + height > bounds.Bottom && y > bounds.Top)
                    break;
                foreach (DetailBand band in Bands.OfType<DetailBand>())
                    y += band.Print(graphics, _rows[_next], bounds.Left, y);
            }
            return _next < _rows.Length;
        }

        // Letter pages at 100 dots an inch with one-inch margins, as a printer's page would be.
        private void ShowPages()
        {
            Size size = Landscape ? new Size(1100, 850) : new Size(850, 1100);
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.Gray };
            _next = 0;
            bool more = true;
            while (more)
            {
                var page = new Bitmap(size.Width, size.Height);
                page.SetResolution(100, 100);
                using (Graphics graphics = Graphics.FromImage(page))
                {
                    graphics.Clear(Color.White);
                    more = PrintPage(graphics, new Rectangle(100, 100, size.Width - 200, size.Height - 200));
                }
                panel.Controls.Add(new PictureBox { Image = page, Size = size, Margin = new Padding(10) });
            }
            using (var form = new Form { Text = "Print Preview", Size = new Size(size.Width + 60, 800), WindowState = FormWindowState.Maximized })
            {
                form.Controls.Add(panel);
                form.ShowDialog();
            }
        }
    }

    public class Band : Component
    {
        public DXCollection<XRControl> Controls { get; } = new DXCollection<XRControl>();

        internal float Measure(Graphics graphics, object row)
        {
            return Controls.Select(c => c.Measure(graphics, row).Height).DefaultIfEmpty(0).Max();
        }

        internal float Print(Graphics graphics, object row, float left, float top)
        {
            foreach (XRControl control in Controls)
            {
                SizeF size = control.Measure(graphics, row);
                graphics.DrawString(control.TextFor(row), control.Font, Brushes.Black, new RectangleF(left + control.Left, top, control.Width, size.Height));
            }
            return Measure(graphics, row);
        }
    }

    public class DetailBand : Band
    {
    }

    public class XRControl : Component
    {
        public string Text { get; set; } = "";
        public Font Font { get; set; } = new Font("Times New Roman", 9.75f);
        public int Left { get; set; }
        public int Width { get; set; } = 100;
        public DXCollection<XRBinding> DataBindings { get; } = new DXCollection<XRBinding>();

        // The text printed for a row: the bound field's value, else Text.
        internal string TextFor(object row)
        {
            XRBinding binding = DataBindings.FirstOrDefault(b => b.PropertyName == "Text");
            if (binding == null || row == null)
                return Text;
            PropertyDescriptor field = TypeDescriptor.GetProperties(row)[binding.DataMember];
            object value = field != null ? field.GetValue(row) : null;
            return value != null ? value.ToString() : "";
        }

        internal SizeF Measure(Graphics graphics, object row)
        {
            string text = TextFor(row);
            return graphics.MeasureString(text.Length > 0 ? text : " ", Font, Width);
        }
    }

    public class XRLabel : XRControl
    {
    }

    // Binds a control property (Text) to a field (DataMember) of the report's rows.
    public class XRBinding
    {
        public XRBinding(string propertyName, object dataSource, string dataMember)
        {
            PropertyName = propertyName;
            DataSource = dataSource;
            DataMember = dataMember;
        }

        public string PropertyName { get; }
        public object DataSource { get; }
        public string DataMember { get; }
    }
}
