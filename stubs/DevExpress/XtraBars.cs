// Stand-in for DevExpress.XtraBars: a BarManager whose bars become a MenuStrip (the main menu), a
// StatusStrip (the status bar) or ToolStrips, docked in the BarDockControls of its form. Each link
// of an item becomes a tool strip item that follows the item's Caption, Glyph, Enabled and
// Visibility and raises its ItemClick. Written for this program from its callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarDockStyle { None, Left, Top, Right, Bottom }

    [Flags]
    public enum BarCanDockStyle { Bottom = 16 }

    public enum BarItemVisibility { Always, Never }

    public enum BarItemPaintStyle { Standard, CaptionGlyph }

    [Flags]
    public enum BarLinkUserDefines { None = 0, PaintStyle = 1 }

    public enum BarStaticItemSize { Content, Spring }

    public enum BarItemLinkAlignment { Default, Right }

    internal enum LinkPlace { Menu, Tool, Status }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item)
        {
            Item = item;
        }

        public BarItem Item { get; }
    }

    public class BarManager : Component, ISupportInitialize
    {
        private int _initCount;

        public BarManager()
        {
            Items.Changed += (s, e) => { foreach (BarItem item in Items) item.Manager = this; };
        }

        public BarManager(IContainer container) : this()
        {
            container.Add(this);
        }

        public DXCollection<Bar> Bars { get; } = new DXCollection<Bar>();
        public DXCollection<BarDockControl> DockControls { get; } = new DXCollection<BarDockControl>();
        public DXCollection<BarItem> Items { get; } = new DXCollection<BarItem>();
        public DXCollection<RepositoryItem> RepositoryItems { get; } = new DXCollection<RepositoryItem>();
        public Control Form { get; set; }
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public int MaxItemId { get; set; }

        public void BeginInit()
        {
            _initCount++;
        }

        public void EndInit()
        {
            if (--_initCount == 0)
                Build();
        }

        // The designer adds the dock controls top, bottom, left, right; each bar goes to its side.
        private void Build()
        {
            DockStyle[] sides = { DockStyle.Top, DockStyle.Bottom, DockStyle.Left, DockStyle.Right };
            for (int i = 0; i < DockControls.Count && i < sides.Length; i++)
            {
                DockControls[i].Dock = sides[i];
                DockControls[i].FitSize();
                if (DockControls[i].Parent == null && Form != null)
                    Form.Controls.Add(DockControls[i]);
            }
            foreach (Bar bar in Bars.OrderBy(b => b.DockRow).ThenBy(b => b.DockCol))
            {
                DockStyle side = bar.DockStyle == BarDockStyle.Bottom ? DockStyle.Bottom
                    : bar.DockStyle == BarDockStyle.Left ? DockStyle.Left
                    : bar.DockStyle == BarDockStyle.Right ? DockStyle.Right : DockStyle.Top;
                BarDockControl dock = DockControls.FirstOrDefault(d => d.Dock == side);
                if (dock == null)
                    continue;
                ToolStrip strip = bar.CreateStrip(bar == MainMenu, bar == StatusBar);
                dock.AddStrip(strip);
                var form = Form as Form;
                if (bar == MainMenu && form != null)
                    form.MainMenuStrip = (MenuStrip)strip;
            }
        }

        internal static void AddLinks(ToolStripItemCollection target, IEnumerable<LinkPersistInfo> links, LinkPlace place)
        {
            foreach (LinkPersistInfo link in links)
            {
                if (link.BeginGroup && target.Count > 0)
                    target.Add(new ToolStripSeparator());
                target.Add(link.Item.CreateLink(place, link.PaintStyle));
            }
        }
    }

    // The strip a bar becomes, docked in its BarDockControl.
    public class Bar
    {
        public string BarName { get; set; } = "";
        public string Text { get; set; } = "";
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; }
        public BarOptions OptionsBar { get; } = new BarOptions();
        public DXCollection<LinkPersistInfo> LinksPersistInfo { get; } = new DXCollection<LinkPersistInfo>();

        internal ToolStrip CreateStrip(bool mainMenu, bool statusBar)
        {
            ToolStrip strip = mainMenu ? new MenuStrip() : statusBar ? new StatusStrip { SizingGrip = false } : new ToolStrip();
            strip.Text = Text;
            strip.Name = BarName;
            strip.Stretch = mainMenu || statusBar || OptionsBar.UseWholeRow;
            if (!OptionsBar.DrawDragBorder)
                strip.GripStyle = ToolStripGripStyle.Hidden;
            if (DockStyle == BarDockStyle.Left || DockStyle == BarDockStyle.Right)
                strip.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow;
            else if (OptionsBar.MultiLine)
                strip.LayoutStyle = ToolStripLayoutStyle.Flow;
            BarManager.AddLinks(strip.Items, LinksPersistInfo, mainMenu ? LinkPlace.Menu : statusBar ? LinkPlace.Status : LinkPlace.Tool);
            return strip;
        }
    }

    public class BarOptions
    {
        public bool MultiLine { get; set; }
        public bool UseWholeRow { get; set; }
        public bool AllowQuickCustomization { get; set; } = true;
        public bool DrawDragBorder { get; set; } = true;
    }

    // Holds the strips of one side of the form; its size follows theirs.
    public class BarDockControl : Panel
    {
        internal void AddStrip(ToolStrip strip)
        {
            strip.Dock = Dock;
            Controls.Add(strip);
            strip.BringToFront(); // a later row docks inside the earlier ones
            strip.SizeChanged += (s, e) => FitSize();
            FitSize();
        }

        internal void FitSize()
        {
            ToolStrip[] strips = Controls.OfType<ToolStrip>().ToArray();
            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom)
                Height = strips.Sum(s => s.Height);
            else
                Width = strips.Sum(s => s.Width);
        }
    }

    // How an item is placed in a bar or sub menu.
    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false)
        {
        }

        public LinkPersistInfo(BarItem item, bool beginGroup)
        {
            Item = item;
            BeginGroup = beginGroup;
        }

        public LinkPersistInfo(BarLinkUserDefines userDefines, BarItem item, BarItemPaintStyle paintStyle) : this(item, false)
        {
            if ((userDefines & BarLinkUserDefines.PaintStyle) != 0)
                PaintStyle = paintStyle;
        }

        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public BarItemPaintStyle PaintStyle { get; }
    }

    public abstract class BarItem : Component
    {
        private readonly List<KeyValuePair<ToolStripItem, BarItemPaintStyle>> _links = new List<KeyValuePair<ToolStripItem, BarItemPaintStyle>>();
        private string _caption = "";
        private Image _glyph;
        private bool _enabled = true;
        private BarItemVisibility _visibility;
        private BarItemLinkAlignment _alignment;

        public event ItemClickEventHandler ItemClick;

        public int Id { get; set; }
        public string Name { get; set; } = "";
        public string Caption { get { return _caption; } set { _caption = value; UpdateLinks(); } }
        public Image Glyph { get { return _glyph; } set { _glyph = value; UpdateLinks(); } }
        public bool Enabled { get { return _enabled; } set { _enabled = value; UpdateLinks(); } }
        public BarItemVisibility Visibility { get { return _visibility; } set { _visibility = value; UpdateLinks(); } }
        public BarItemLinkAlignment Alignment { get { return _alignment; } set { _alignment = value; UpdateLinks(); } }

        internal BarManager Manager { get; set; }

        internal ToolStripItem CreateLink(LinkPlace place, BarItemPaintStyle paintStyle)
        {
            ToolStripItem item = CreateStripItem(place);
            item.Click += (s, e) => OnClick();
            _links.Add(new KeyValuePair<ToolStripItem, BarItemPaintStyle>(item, paintStyle));
            UpdateLink(item, paintStyle);
            return item;
        }

        internal virtual ToolStripItem CreateStripItem(LinkPlace place)
        {
            return place == LinkPlace.Menu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
        }

        // Shows the item's state on one of its tool strip items.
        internal virtual void UpdateLink(ToolStripItem item, BarItemPaintStyle paintStyle)
        {
            item.Enabled = _enabled;
            item.Visible = _visibility == BarItemVisibility.Always;
            item.Alignment = _alignment == BarItemLinkAlignment.Right ? ToolStripItemAlignment.Right : ToolStripItemAlignment.Left;
            if (item is ToolStripControlHost)
            {
                item.ToolTipText = _caption;
                return;
            }
            item.Text = _caption;
            item.Image = _glyph;
            bool glyphOnly = paintStyle == BarItemPaintStyle.Standard && _glyph != null && item is ToolStripButton;
            item.DisplayStyle = glyphOnly ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText;
            if (glyphOnly)
                item.ToolTipText = _caption;
        }

        protected void UpdateLinks()
        {
            foreach (KeyValuePair<ToolStripItem, BarItemPaintStyle> link in _links)
            {
                ToolStrip owner = link.Key.Owner;
                if (owner != null && owner.IsHandleCreated && owner.InvokeRequired)
                    owner.BeginInvoke((Action)(() => UpdateLink(link.Key, link.Value)));
                else
                    UpdateLink(link.Key, link.Value);
            }
        }

        internal virtual void OnClick()
        {
            ItemClick?.Invoke(this, new ItemClickEventArgs(this));
        }
    }

    public class BarButtonItem : BarItem
    {
    }

    // Its entries are filled by code; until then it shows its caption.
    public class BarListItem : BarItem
    {
    }

    // A text (and glyph) item; in a status bar a Spring item takes the free width.
    public class BarStaticItem : BarItem
    {
        private BorderStyles _border;
        private Font _ownFont;
        private bool _useOwnFont;
        private StringAlignment _textAlignment = StringAlignment.Center;
        private BarStaticItemSize _autoSize;

        public BorderStyles Border { get { return _border; } set { _border = value; UpdateLinks(); } }
        public Font OwnFont { get { return _ownFont; } set { _ownFont = value; UpdateLinks(); } }
        public bool UseOwnFont { get { return _useOwnFont; } set { _useOwnFont = value; UpdateLinks(); } }
        public StringAlignment TextAlignment { get { return _textAlignment; } set { _textAlignment = value; UpdateLinks(); } }
        public BarStaticItemSize AutoSize { get { return _autoSize; } set { _autoSize = value; UpdateLinks(); } }
        public int Width { get; set; }

        internal override ToolStripItem CreateStripItem(LinkPlace place)
        {
            return place == LinkPlace.Status ? new ToolStripStatusLabel() : new ToolStripLabel();
        }

        internal override void UpdateLink(ToolStripItem item, BarItemPaintStyle paintStyle)
        {
            base.UpdateLink(item, paintStyle);
            item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            item.TextAlign = _textAlignment == StringAlignment.Near ? ContentAlignment.MiddleLeft
                : _textAlignment == StringAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleCenter;
            if (_useOwnFont && _ownFont != null)
                item.Font = _ownFont;
            var label = item as ToolStripStatusLabel;
            if (label != null)
            {
                label.Spring = _autoSize == BarStaticItemSize.Spring;
                label.BorderSides = _border == BorderStyles.NoBorder ? ToolStripStatusLabelBorderSides.None : ToolStripStatusLabelBorderSides.All;
                label.BorderStyle = Border3DStyle.SunkenOuter;
            }
        }
    }

    // A menu of further links.
    public class BarSubItem : BarItem
    {
        public DXCollection<LinkPersistInfo> LinksPersistInfo { get; } = new DXCollection<LinkPersistInfo>();

        internal override ToolStripItem CreateStripItem(LinkPlace place)
        {
            ToolStripDropDownItem item = place == LinkPlace.Menu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
            BarManager.AddLinks(item.DropDownItems, LinksPersistInfo, LinkPlace.Menu);
            return item;
        }
    }

    // A check item; items of one GroupIndex (above 0) act as radio buttons.
    public class BarCheckItem : BarItem
    {
        private bool _checked;

        public int GroupIndex { get; set; }

        public bool Checked
        {
            get { return _checked; }
            set
            {
                _checked = value;
                if (value && GroupIndex > 0 && Manager != null)
                {
                    foreach (BarCheckItem other in Manager.Items.OfType<BarCheckItem>())
                    {
                        if (other != this && other.GroupIndex == GroupIndex && other.Checked)
                            other.Checked = false;
                    }
                }
                UpdateLinks();
            }
        }

        internal override void UpdateLink(ToolStripItem item, BarItemPaintStyle paintStyle)
        {
            base.UpdateLink(item, paintStyle);
            var menu = item as ToolStripMenuItem;
            if (menu != null)
                menu.Checked = _checked;
            var button = item as ToolStripButton;
            if (button != null)
                button.Checked = _checked;
        }

        internal override void OnClick()
        {
            Checked = GroupIndex > 0 || !_checked;
            base.OnClick();
        }
    }

    // An editor in a bar or menu, made by its repository item.
    public class BarEditItem : BarItem
    {
        public RepositoryItem Edit { get; set; }

        internal override ToolStripItem CreateStripItem(LinkPlace place)
        {
            return Edit != null ? Edit.CreateBarEditor() : new ToolStripTextBox();
        }
    }
}
