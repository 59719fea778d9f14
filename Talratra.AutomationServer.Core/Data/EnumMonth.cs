/*
 * Months of the year, numbered 1 for January through 12 for December.
 */
namespace Talratra.AutomationServer.Core.Data
{
    public enum EnumMonth
    {
        January = 1,
        February,
        March,
        April,
        May,
        June,
        July,
        August,
        September,
        October,
        November,
        December
    }
}
