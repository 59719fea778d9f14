// Stand-in for DevExpress.XtraVerticalGrid, which no package registry here serves: a plain WinForms grid
// of rows, each a caption beside an editor, with only the members the job dialog calls. What the user
// edits is what the row's Properties.Value returns: a check box a bool, a spin box a number of the type
// the value had, a combo box the item picked, a row without RowEdit its text.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraVerticalGrid.Rows;

namespace DevExpress.XtraVerticalGrid.Rows
{
    public class RowProperties
    {
        private object _value;

        internal event EventHandler ValueChanged;

        public string Caption { get; set; }
        public RepositoryItem RowEdit { get; set; }

        public object Value
        {
            get { return _value; }
            set
            {
                _value = value;
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Takes the editor's value without echoing it back to the editor.
        /// </summary>
        internal void SetFromEditor(object value) => _value = value;
    }

    public class EditorRow
    {
        public RowProperties Properties { get; } = new RowProperties();
    }
}

namespace DevExpress.XtraVerticalGrid
{
    public enum LayoutViewStyle
    {
        BandsView,
        SingleRecordView,
        MultiRecordView
    }

    public class OptionsView
    {
        public int MinRowAutoHeight { get; set; }
    }

    public class RepositoryItemCollection : Collection<RepositoryItem>
    {
        public RepositoryItem Add(string editorName)
        {
            RepositoryItem item;
            switch (editorName)
            {
                case "CheckEdit":
                    item = new RepositoryItemCheckEdit();
                    break;
                case "SpinEdit":
                    item = new RepositoryItemSpinEdit();
                    break;
                case "ComboBoxEdit":
                    item = new RepositoryItemComboBox();
                    break;
                default:
                    throw new ArgumentException("Unknown editor: " + editorName);
            }
            Add(item);
            return item;
        }
    }

    public class VGridRowCollection : Collection<EditorRow>
    {
        private readonly VGridControl _grid;

        internal VGridRowCollection(VGridControl grid)
        {
            _grid = grid;
        }

        protected override void InsertItem(int index, EditorRow item)
        {
            base.InsertItem(index, item);
            _grid.AddRowControls(item);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            _grid.ClearRowControls();
        }
    }

    public class VGridControl : UserControl, ISupportInitialize
    {
        public VGridControl()
        {
            Rows = new VGridRowCollection(this);
            AutoScroll = true;
        }

        public VGridRowCollection Rows { get; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        /// <summary>
        /// This stub only stores LayoutStyle, RecordWidth and RowHeaderWidth and never reads them,
        /// always giving captions a width of 140. The real VGridControl uses these values to lay
        /// out its records and row headers.
        /// </summary>
        public LayoutViewStyle LayoutStyle { get; set; }
        public OptionsView OptionsView { get; } = new OptionsView();
        public int RecordWidth { get; set; }
        public int RowHeaderWidth { get; set; }

        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, so every row added to Rows builds its
        /// controls at once. The real control defers its layout updates between the two calls.
        /// </summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        internal void ClearRowControls()
        {
            Controls.Clear();
        }

        /// <summary>
        /// A row is a caption beside its editor; each new row docks below the ones before it.
        /// </summary>
        internal void AddRowControls(EditorRow row)
        {
            var panel = new Panel { Dock = DockStyle.Top, Height = Math.Max(OptionsView.MinRowAutoHeight, 26) };
            var editor = CreateEditor(row.Properties);
            editor.Dock = DockStyle.Fill;
            panel.Controls.Add(editor);
            panel.Controls.Add(new Label { Text = row.Properties.Caption, Dock = DockStyle.Left, Width = 140, TextAlign = System.Drawing.ContentAlignment.MiddleLeft });
            Controls.Add(panel);
            panel.BringToFront();
        }

        private static Control CreateEditor(RowProperties properties)
        {
            switch (properties.RowEdit)
            {
                case RepositoryItemCheckEdit _:
                    var check = new CheckBox { Checked = properties.Value is bool b && b };
                    check.CheckedChanged += (s, e) => properties.SetFromEditor(check.Checked);
                    properties.ValueChanged += (s, e) => check.Checked = properties.Value is bool v && v;
                    return check;
                case RepositoryItemSpinEdit _:
                    var spin = new NumericUpDown { Minimum = decimal.MinValue, Maximum = decimal.MaxValue };
                    Action showValue = () =>
                    {
                        decimal number = Convert.ToDecimal(properties.Value ?? 0);
                        spin.DecimalPlaces = BitConverter.GetBytes(decimal.GetBits(number)[3])[2];
                        spin.Value = number;
                    };
                    showValue();
                    spin.ValueChanged += (s, e) => properties.SetFromEditor(Convert.ChangeType(spin.Value, (properties.Value ?? 0d).GetType()));
                    properties.ValueChanged += (s, e) => showValue();
                    return spin;
                case RepositoryItemComboBox item:
                    var combo = new ComboBoxEdit { FormattingEnabled = true, DropDownStyle = item.TextEditStyle == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
                    combo.Items.AddRange(item.Items.ToArray());
                    combo.Format += (s, e) => e.Value = item.GetDisplayText(e.ListItem, e.ListItem == combo.SelectedItem);
                    bool loading = true;
                    Action selectValue = () =>
                    {
                        loading = true;
                        combo.SelectedItem = properties.Value;
                        loading = false;
                    };
                    selectValue();
                    combo.SelectedIndexChanged += (s, e) =>
                    {
                        if (!loading)
                        {
                            properties.SetFromEditor(combo.SelectedItem);
                            item.RaiseSelectedIndexChanged(combo);
                        }
                    };
                    properties.ValueChanged += (s, e) => selectValue();
                    return combo;
                default:
                    var text = new TextBox { Text = properties.Value?.ToString() ?? "" };
                    text.TextChanged += (s, e) => properties.SetFromEditor(text.Text);
                    properties.ValueChanged += (s, e) => text.Text = properties.Value?.ToString() ?? "";
                    return text;
            }
        }
    }
}
