namespace Talratra.AutomationServer.Interfaces
{
    /// <summary>
    /// Id identifies the choice internally, while DisplayName is only what the user sees.
    /// </summary>
    public interface IListValue
    {
        string Id { get; }

        /// <summary>
        /// wird in der Combobox angezeiget
        /// </summary>
        string DisplayName { get; }
    }
}
