// Stand-in for DevExpress.XtraEditors, which no package registry here serves: repository items that
// describe a grid row's editor, the combo box editor and the display-text event arguments, on plain
// WinForms with only the members the job dialog calls.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.Controls
{
    public enum TextEditStyles
    {
        Standard,
        DisableTextEditor,
        HideTextEditor
    }

    public class CustomDisplayTextEventArgs : EventArgs
    {
        public CustomDisplayTextEventArgs(object value, string displayText)
        {
            Value = value;
            DisplayText = displayText;
        }

        public object Value { get; private set; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomDisplayTextEventHandler(object sender, CustomDisplayTextEventArgs e);
}

namespace DevExpress.XtraEditors
{
    public class CustomItemDisplayTextEventArgs : Controls.CustomDisplayTextEventArgs
    {
        public CustomItemDisplayTextEventArgs(object value, string displayText) : base(value, displayText)
        {
        }
    }

    public delegate void CustomItemDisplayTextEventHandler(object sender, CustomItemDisplayTextEventArgs e);

    /// <summary>
    /// Drop-down editor of a RepositoryItemComboBox; the sender of its SelectedIndexChanged.
    /// </summary>
    public class ComboBoxEdit : ComboBox
    {
    }
}

namespace DevExpress.XtraEditors.Repository
{
    using DevExpress.XtraEditors.Controls;

    /// <summary>
    /// Describes the editor of a grid row; the grid builds the control from it.
    /// </summary>
    public abstract class RepositoryItem
    {
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
    }

    public class RepositoryItemSpinEdit : RepositoryItem
    {
    }

    public class RepositoryItemComboBox : RepositoryItem
    {
        public List<object> Items { get; } = new List<object>();
        public TextEditStyles TextEditStyle { get; set; }

        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event CustomItemDisplayTextEventHandler CustomItemDisplayText;
        public event EventHandler SelectedIndexChanged;

        /// <summary>
        /// The closed editor's text goes through CustomDisplayText, each list entry's through
        /// CustomItemDisplayText.
        /// </summary>
        internal string GetDisplayText(object value, bool isEditValue)
        {
            string text = value?.ToString() ?? "";
            if (isEditValue && CustomDisplayText != null)
            {
                var e = new CustomDisplayTextEventArgs(value, text);
                CustomDisplayText(this, e);
                return e.DisplayText;
            }
            if (!isEditValue && CustomItemDisplayText != null)
            {
                var e = new CustomItemDisplayTextEventArgs(value, text);
                CustomItemDisplayText(this, e);
                return e.DisplayText;
            }
            return text;
        }

        internal void RaiseSelectedIndexChanged(ComboBoxEdit editor) => SelectedIndexChanged?.Invoke(editor, EventArgs.Empty);
    }
}
