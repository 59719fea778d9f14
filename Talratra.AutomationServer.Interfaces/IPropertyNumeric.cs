/*
 * A numeric property with a value range and a number of decimal places.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public interface IPropertyNumeric : IProperty
    {
        double MinValue { get; set; }
        double MaxValue { get; set; }
        int DecimalPlaces { get; set; }
    }
}
