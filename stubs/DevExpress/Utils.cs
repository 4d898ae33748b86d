// Stand-in for DevExpress.Utils, DevExpress.LookAndFeel and DevExpress.Data: appearances, format
// settings, image collections and the small enums the screens' designer code sets. Written for
// this program from its callers; the drawing itself is left to Windows Forms.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    // The collections that designer code fills with AddRange; Changed tells the owner.
    public class DXCollection<T> : Collection<T>
    {
        public event EventHandler Changed;

        public void AddRange(T[] items)
        {
            foreach (T item in items)
                Add(item);
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            OnChanged();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            OnChanged();
        }

        private void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }

    public enum HorzAlignment { Default, Near, Center, Far }

    public enum FormatType { None, Numeric, DateTime }

    // Colours and font of a control or grid element; setting one turns on its Use flag.
    public class AppearanceObject
    {
        private Color _backColor = Color.Empty;
        private Color _backColor2 = Color.Empty;
        private Color _borderColor = Color.Empty;
        private Color _foreColor = Color.Empty;
        private Font _font;

        public AppearanceObject()
        {
            Options = new AppearanceOptions(this);
            TextOptions = new TextOptions(this);
        }

        public event EventHandler Changed;

        public AppearanceOptions Options { get; }
        public TextOptions TextOptions { get; }

        public Color BackColor
        {
            get { return _backColor; }
            set { _backColor = value; Options.UseBackColor = true; }
        }

        public Color BackColor2
        {
            get { return _backColor2; }
            set { _backColor2 = value; OnChanged(); }
        }

        public Color BorderColor
        {
            get { return _borderColor; }
            set { _borderColor = value; Options.UseBorderColor = true; }
        }

        public Color ForeColor
        {
            get { return _foreColor; }
            set { _foreColor = value; Options.UseForeColor = true; }
        }

        public Font Font
        {
            get { return _font; }
            set { _font = value; Options.UseFont = true; }
        }

        internal void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        // Hands the colours and font that are in use on to a Windows Forms control.
        internal void ApplyTo(Control control)
        {
            if (Options.UseBackColor && !_backColor.IsEmpty)
                control.BackColor = _backColor;
            if (Options.UseForeColor && !_foreColor.IsEmpty)
                control.ForeColor = _foreColor;
            if (Options.UseFont && _font != null)
                control.Font = _font;
        }

        internal void ApplyTo(DataGridViewCellStyle style)
        {
            if (Options.UseBackColor && !_backColor.IsEmpty)
                style.BackColor = _backColor;
            if (Options.UseForeColor && !_foreColor.IsEmpty)
                style.ForeColor = _foreColor;
            if (Options.UseFont && _font != null)
                style.Font = _font;
        }
    }

    public class AppearanceOptions
    {
        private readonly AppearanceObject _owner;
        private bool _useBackColor, _useBorderColor, _useForeColor, _useFont, _useTextOptions;

        internal AppearanceOptions(AppearanceObject owner)
        {
            _owner = owner;
        }

        public bool UseBackColor { get { return _useBackColor; } set { _useBackColor = value; _owner.OnChanged(); } }
        public bool UseBorderColor { get { return _useBorderColor; } set { _useBorderColor = value; _owner.OnChanged(); } }
        public bool UseForeColor { get { return _useForeColor; } set { _useForeColor = value; _owner.OnChanged(); } }
        public bool UseFont { get { return _useFont; } set { _useFont = value; _owner.OnChanged(); } }
        public bool UseTextOptions { get { return _useTextOptions; } set { _useTextOptions = value; _owner.OnChanged(); } }
    }

    public class TextOptions
    {
        private readonly AppearanceObject _owner;
        private HorzAlignment _hAlignment;

        internal TextOptions(AppearanceObject owner)
        {
            _owner = owner;
        }

        public HorzAlignment HAlignment
        {
            get { return _hAlignment; }
            set { _hAlignment = value; _owner.Options.UseTextOptions = true; }
        }
    }

    // How a grid column formats its values: a .NET format string applied when FormatType is set.
    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
    }

    // Which parts of a layout to save or restore; the stand-in always handles the whole layout.
    public class OptionsLayoutBase
    {
        public static OptionsLayoutBase FullLayout { get; } = new OptionsLayoutBase();
    }

    // A list of small images (e.g. for image combo boxes), filled from a resource stream.
    public class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection()
        {
        }

        public ImageCollection(IContainer container)
        {
            container.Add(this);
        }

        public List<Image> Images { get; } = new List<Image>();

        public ImageCollectionStreamer ImageStream
        {
            get { return new ImageCollectionStreamer(Images); }
            set
            {
                Images.Clear();
                if (value != null)
                    Images.AddRange(value.Images);
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }

    // The resource form of an image collection. In a .resx it is written as text: a base64 image
    // strip whose height is the size of each square image, cut left to right.
    [TypeConverter(typeof(ImageCollectionStreamerConverter))]
    public class ImageCollectionStreamer
    {
        public ImageCollectionStreamer(IEnumerable<Image> images)
        {
            Images = new List<Image>(images);
        }

        public List<Image> Images { get; }

        internal static ImageCollectionStreamer FromStrip(string base64)
        {
            var images = new List<Image>();
            using (var strip = new Bitmap(new MemoryStream(Convert.FromBase64String(base64))))
            {
                int size = strip.Height;
                for (int x = 0; size > 0 && x + size <= strip.Width; x += size)
                    images.Add(strip.Clone(new Rectangle(x, 0, size, size), strip.PixelFormat));
            }
            return new ImageCollectionStreamer(images);
        }
    }

    public class ImageCollectionStreamerConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            return text != null ? ImageCollectionStreamer.FromStrip(text.Trim()) : base.ConvertFrom(context, culture, value);
        }
    }
}

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D }

    // The paint style a control asks for; Windows Forms draws its own style.
    public class UserLookAndFeel
    {
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Flat;
        public bool UseDefaultLookAndFeel { get; set; } = true;
    }
}

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }

    public enum SummaryItemType { None, Sum }
}
