// Stand-in for DevExpress.XtraEditors.Repository: the editor settings that grid columns and bar
// edit items share. Each item makes the Windows Forms grid column or tool strip control that
// shows and edits its values. Written for this program from its callers.
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; } = "";
        public bool AutoHeight { get; set; } = true;

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        internal virtual DataGridViewColumn CreateGridColumn()
        {
            return new DataGridViewTextBoxColumn();
        }

        internal virtual ToolStripItem CreateBarEditor()
        {
            return new ToolStripTextBox();
        }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public MaskProperties Mask { get; } = new MaskProperties();
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public DXCollection<EditorButton> Buttons { get; } = new DXCollection<EditorButton>();
        public TextEditStyles TextEditStyle { get; set; }
    }

    // A drop-down list of the rows of DataSource: shows DisplayMember, stores ValueMember.
    public class RepositoryItemLookUpEdit : RepositoryItemButtonEdit
    {
        public DXCollection<LookUpColumnInfo> Columns { get; } = new DXCollection<LookUpColumnInfo>();
        public object DataSource { get; set; }
        public string DisplayMember { get; set; } = "";
        public string ValueMember { get; set; } = "";
        public string NullText { get; set; } = "";

        private string Shown
        {
            get
            {
                LookUpColumnInfo first = Columns.FirstOrDefault(c => c.Visible);
                return DisplayMember.Length > 0 || first == null ? DisplayMember : first.FieldName;
            }
        }

        internal override DataGridViewColumn CreateGridColumn()
        {
            var column = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
            column.DataSource = DataSource;
            column.DisplayMember = Shown;
            column.ValueMember = ValueMember;
            return column;
        }

        internal override ToolStripItem CreateBarEditor()
        {
            var box = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            box.ComboBox.DataSource = DataSource;
            box.ComboBox.DisplayMember = Shown;
            box.ComboBox.ValueMember = ValueMember;
            return box;
        }
    }

    // A drop-down of fixed entries.
    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        public DXCollection<object> Items { get; } = new DXCollection<object>();
        public CharacterCasing CharacterCasing { get; set; }

        internal override DataGridViewColumn CreateGridColumn()
        {
            var column = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
            column.Items.AddRange(Items.ToArray());
            return column;
        }

        internal override ToolStripItem CreateBarEditor()
        {
            var box = new ToolStripComboBox();
            box.DropDownStyle = TextEditStyle == TextEditStyles.DisableTextEditor ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            box.Items.AddRange(Items.ToArray());
            return box;
        }
    }

    // A drop-down that shows each stored value as its item's description.
    public class RepositoryItemImageComboBox : RepositoryItemButtonEdit
    {
        public DXCollection<ImageComboBoxItem> Items { get; } = new DXCollection<ImageComboBoxItem>();
        public ShowDropDown ShowDropDown { get; set; } = ShowDropDown.SingleClick;
        public object SmallImages { get; set; }

        internal override DataGridViewColumn CreateGridColumn()
        {
            var column = new DataGridViewComboBoxColumn { DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing };
            column.DataSource = Items.ToList();
            column.DisplayMember = "Description";
            column.ValueMember = "Value";
            return column;
        }
    }

    public class RepositoryItemHyperLinkEdit : RepositoryItemButtonEdit
    {
        public bool SingleClick { get; set; }

        internal override DataGridViewColumn CreateGridColumn()
        {
            return new DataGridViewLinkColumn();
        }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        internal override DataGridViewColumn CreateGridColumn()
        {
            return new DataGridViewCheckBoxColumn();
        }
    }

    public class RepositoryItemProgressBar : RepositoryItem
    {
    }
}
