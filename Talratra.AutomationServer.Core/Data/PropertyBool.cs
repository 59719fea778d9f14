/*
 * A yes/no property definition that stores its names and a boxed bool default. GetValueFromString
 * turns text into a PropertyValue and falls back to the default.
 */
using System;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class PropertyBool : IPropertyBool
    {
        public PropertyBool(string internalName, string displayName, bool defaultValue)
        {
            InternalName = internalName;
            DisplayName = displayName;
            DefaultValue = defaultValue;
        }

        /// <summary>
        /// Typed as object but read back with a bool cast, so assigning a non-bool makes
        /// GetValueFromString throw InvalidCastException.
        /// </summary>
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
                return EnumPropertyType.Bool;
            }
        }

        public IPropertyValue GetValueFromString(string value)
        {
            var result = (bool)DefaultValue;
            // Boolean.TryParse accepts "true" or "false" in any letter case; anything else, null
            // included, yields the default.
            if (!Boolean.TryParse(value, out result))
            {
                result = (bool)DefaultValue;
            }
            return new PropertyValue(InternalName, result);
        }
    }
}
