/*
 * A choice property definition whose allowed values are the entries in ListItems.
 * GetValueFromString maps an incoming id to the matching entry and falls back to DefaultValue when
 * none matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class PropertyList : IPropertyList
    {
        /// <summary>
        /// Filled by callers after construction; the setter is private, but items can still be
        /// added to the list.
        /// </summary>
        public List<IListValue> ListItems
        {
            get;
            private set;
        } = new List<IListValue>();

        public PropertyList(string internalName, string displayName) : base()
        {
            InternalName = internalName;
            DisplayName = displayName;
            DefaultValue = 0;
        }

        public object DefaultValue
        {
            get;
            set;
        }

        public string DisplayName
        {
            get;
            private set;
        }

        public string InternalName
        {
            get;
            private set;
        }

        public EnumPropertyType PropertyType
        {
            get
            {
                return EnumPropertyType.List;
            }
        }

        public IPropertyValue GetValueFromString(string value)
        {
            // The comparison ignores case, so "High" matches an entry with id "high". With
            // duplicate ids, the first in list order wins.
            var listValue = this.ListItems.Where(i => String.Equals(i.Id, value, StringComparison.OrdinalIgnoreCase)).FirstOrDefault();
            if(listValue == null)
            {
                // The fallback is null unless DefaultValue holds an IListValue.
                listValue = DefaultValue as IListValue;
            }
            return new PropertyValue(InternalName, listValue);
        }
    }
}
