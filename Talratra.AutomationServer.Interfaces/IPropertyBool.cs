namespace Talratra.AutomationServer.Interfaces
{
    /// <summary>
    /// A yes/no setting; its value is a bool.
    /// </summary>
    public interface IPropertyBool : IProperty
    {
    }
}
