/*
 * An immutable choice for a list property. It pairs the Id that PropertyList matches input against
 * with the DisplayName that ToString returns for display.
 */
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class ListValue : IListValue
    {
        public ListValue(string id, string displayName)
        {
            Id = id;
            DisplayName = displayName;
        }

        public string DisplayName
        {
            get;
            private set;
        }

        public string Id
        {
            get;
            private set;
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
