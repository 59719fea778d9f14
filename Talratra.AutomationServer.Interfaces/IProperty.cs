/*
 * Describes one job parameter by its names, type and default, and turns a stored string into a
 * value.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public interface IProperty
    {
        string InternalName { get; }
        string DisplayName { get; }
        object DefaultValue { get; set; }
        EnumPropertyType PropertyType { get; }

        IPropertyValue GetValueFromString(string value);
    }
}
