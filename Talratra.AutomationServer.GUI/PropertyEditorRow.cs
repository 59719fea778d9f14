/*
 * Builds one vertical-grid row that edits a single IProperty, taking its caption and starting
 * value from the property and picking the cell editor by property type. For list properties, a
 * drop-down is filled with the list's items, and both display events show each item by its display
 * name.
 */
using System.Collections.Generic;
using System.Linq;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraVerticalGrid;
using DevExpress.XtraVerticalGrid.Rows;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.GUI
{
    public class PropertyEditorRow:EditorRow
    {

      

        public IProperty Property { get; private set; }

        /// <summary>
        /// Set only for List-type properties; it stays null for every other type.
        /// </summary>
        private IPropertyList _listProperty;

        public PropertyEditorRow(IProperty property,VGridControl grid)
        {
           
            this.Property = property;
            Properties.Caption = property.DisplayName;
            Properties.Value = property.DefaultValue;
            // Types other than Bool, Numeric and List leave RowEdit unset.
            switch (property.PropertyType)
            {
                case EnumPropertyType.Bool:
                    Properties.RowEdit = grid.RepositoryItems.Add("CheckEdit");
                    break;
                case EnumPropertyType.Numeric:
                    Properties.RowEdit = grid.RepositoryItems.Add("SpinEdit");
                    break;
                case EnumPropertyType.List:
                    // The repository item is added to the grid's own collection, so the grid holds
                    // it alongside the row.
                    RepositoryItemComboBox repositoryItem = grid.RepositoryItems.Add("ComboBoxEdit") as RepositoryItemComboBox;
                    
                    _listProperty = property as IPropertyList;
                    
                    // Hiding the text editor stops free typing, so a value can come only from the
                    // listed items.
                    repositoryItem.TextEditStyle = TextEditStyles.HideTextEditor ;
                    repositoryItem.Items.AddRange(_listProperty.ListItems.ToArray());
                    // Both handlers go through GetDisplayText, so the closed cell and the open
                    // drop-down show the same text.
                    repositoryItem.CustomDisplayText += ComboItem_CustomDisplayText;
                    repositoryItem.CustomItemDisplayText += ComboItem_CustomItemDisplayText;
                    Properties.Value = _listProperty.DefaultValue;
                    Properties.RowEdit = repositoryItem;
                    break;
               
                   
            }

           
          
        }

        void ComboItem_CustomItemDisplayText(object sender, CustomItemDisplayTextEventArgs e)
        {
            e.DisplayText = GetDisplayText(e.Value as IListValue);

        }

        void ComboItem_CustomDisplayText(object sender, CustomDisplayTextEventArgs e)
        {
            e.DisplayText = GetDisplayText(e.Value as IListValue);
        }
     
        /// <summary>
        /// Returns an empty string for null or for any value that is not an IListValue, so such a
        /// cell shows blank.
        /// </summary>
        string GetDisplayText(IListValue listValue)
        {
            if (null != listValue )
            {
                return listValue.DisplayName;
            }
            return "";
        }



     
    }
}
