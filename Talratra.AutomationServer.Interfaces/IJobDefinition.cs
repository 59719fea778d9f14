using System.Collections.Generic;

namespace Talratra.AutomationServer.Interfaces
{
    /// <summary>
    /// Init receives the property factory, so Properties can only be built once Init has run.
    /// </summary>
    public interface IJobDefinition
    {
        /// <summary>
        /// Called before the other members are read, passing the factory used to create Properties.
        /// </summary>
        void Init(IPropertyFactory propertyFactory);

        /// <summary>
        /// Bezeichnung des Jobs
        /// (z.B. "SMTP E-Mail")
        /// </summary>
        string JobDefinitionId { get; }

        /// <summary>
        /// Darstellung (z.B. in einem selectListItem)
        /// </summary>
        string DisplayName { get; }

        /// <summary>
        /// Erfasste Parameter, die für die Ausführung des Jobs benötigt werden
        /// (z.B. "Empfängeradresse", "Betreff", "Absender", ...)
        /// </summary>
        List<IProperty> Properties { get; }

        /// <summary>
        /// für das "intelligente" Serialisieren und Deserialisieren
        /// </summary>
        string ToString();
    }
}
