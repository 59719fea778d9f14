/*
 * A free-text property definition holding its names, a string default and a Password flag that
 * starts false. GetValueFromString wraps the input as it is.
 */
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class PropertyText : IPropertyText
    {
        public PropertyText(string internalName, string displayName, string defaultValue) 
        {
            InternalName = internalName;
            DisplayName = displayName;
            DefaultValue = defaultValue;
            Password = false;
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

        public bool Password
        {
            get;
            set;
        }

        public EnumPropertyType PropertyType
        {
            get
            {
                return EnumPropertyType.Text;
            }
        }

        /// <summary>
        /// Unlike the bool and numeric properties, no parsing or fallback happens here. Null or
        /// empty input becomes the value, and DefaultValue is not used.
        /// </summary>
        public IPropertyValue GetValueFromString(string value)
        {
            return new PropertyValue(InternalName, value);
        }
    }
}
