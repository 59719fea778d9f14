/*
 * Builds property definitions and list entries behind the interfaces, so callers of
 * AutomationServer.PropertyFactory get the Core.Data types without naming them. Each call returns
 * a new object, and the factory keeps no state.
 */
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core
{
    public class PropertyFactory : IPropertyFactory
    {
        public IPropertyNumeric CreateNumeric(string internalName, string displayName, double defaultValue)
        {
            return new PropertyNumeric(internalName, displayName, defaultValue);
        }

        /// <summary>
        /// A list starts with no items; callers add entries made by CreateListValue to its
        /// ListItems.
        /// </summary>
        public IPropertyList CreateList(string internalName, string displayName)
        {
            return new PropertyList(internalName, displayName);
        }

        public IPropertyText CreateText(string internalName, string displayName, string defaultValue)
        {
            return new PropertyText(internalName, displayName, defaultValue);
        }

        public IPropertyBool CreateBool(string internalName, string displayName, bool defaultValue)
        {
            return new PropertyBool(internalName, displayName, defaultValue);
        }

        public IListValue CreateListValue(string id, string displayName)
        {
            return new ListValue(id, displayName);
        }
    }
}
