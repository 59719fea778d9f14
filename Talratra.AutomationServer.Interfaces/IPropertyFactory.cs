/*
 * Passed to job definitions through Init; creates typed parameter descriptors and the entries a
 * list can offer.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public interface IPropertyFactory
    {
        IPropertyText CreateText(string internalName, string displayName, string defaultValue);
        IPropertyNumeric CreateNumeric(string internalName, string displayName, double defaultValue);
        IPropertyBool CreateBool(string internalName, string displayName, bool defaultValue);
        /// <summary>
        /// Unlike the other property creators, CreateList takes no default value.
        /// </summary>
        IPropertyList CreateList(string internalName, string displayName);
        IListValue CreateListValue(string id, string displayName);
    }
}
