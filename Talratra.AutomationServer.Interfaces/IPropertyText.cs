/*
 * A text property that can be marked as holding a password.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public interface IPropertyText : IProperty
    {
        bool Password { get; set; }
    }
}
