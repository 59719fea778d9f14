/*
 * One named parameter value, which can be written back out as a string.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public interface IPropertyValue
    {
        string PropertyName { get; }

        object Value { get; }

        string SaveToString();
    }
}
