/*
 * A numeric property definition with a double default plus MinValue, MaxValue and DecimalPlaces
 * settings. GetValueFromString parses text to a double and falls back to the default when parsing
 * fails.
 */
using System;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class PropertyNumeric : IPropertyNumeric
    {
        public PropertyNumeric(string internalName, string displayName, double defaultValue) 
        {
            InternalName = internalName;
            DisplayName = displayName;
            DefaultValue = defaultValue;
        }

        /// <summary>
        /// Must hold a double, because GetValueFromString unboxes it with a direct cast.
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

        public double MinValue
        {
            get;
            set;
        }

        public double MaxValue
        {
            get;
            set;
        }

        public int DecimalPlaces
        {
            get;
            set;
        }

        public EnumPropertyType PropertyType
        {
            get
            {
                return EnumPropertyType.Numeric;
            }
        }

        public IPropertyValue GetValueFromString(string value)
        {
            var result = (double)DefaultValue;
            // Double.TryParse uses the current culture, so "1,5" parses as 1.5 under a
            // comma-decimal culture. Null or text like "abc" yields the default.
            if (!Double.TryParse(value, out result))
            {
                result = (double)DefaultValue;
            }
            return new PropertyValue(InternalName, result);
        }
    }
}
