using System;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    // Class, which save the Value of a Property. Used by the Properties for the Action in the Data.
    public class PropertyValue : IPropertyValue
    {
        // Public contructor to this Class
        public PropertyValue(string propertyName, object value)
        {
            PropertyName = propertyName;
            Value = value;
        }

        // Name of the Property
        public string PropertyName { get; private set; }
        // Value of the Peoperties
        public object Value { get; private set; }

        // Method for Converting the Value to a string. If the value belongs to the
        // ListValue-Class, so the Id of this Value will be written to the 
        // database. Otherwise, only the Value will be converted to the string and
        // written to the Database.
        public string SaveToString()
        {
            // Only an exact ListValue is stored by its Id; a subclass of ListValue fails this type
            // check and is stored through ToString. A null Value throws here.
            if (Value.GetType() == typeof(ListValue))
            {
                return ((IListValue)Value).Id;
            }
            else
            {
                return Value.ToString();
            }
        }

        /// <summary>
        /// Instanziiert ein neues Objekt.
        /// </summary>
        public PropertyValue Clone()
        {
            // The new object shares the same Value reference, so a mutable value is not
            // duplicated.
            return new PropertyValue(PropertyName, Value);
        }
    }
}
