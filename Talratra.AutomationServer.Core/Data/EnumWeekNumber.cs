/*
 * Which occurrence of a weekday in a month: Last is 0, First through Fourth are 1 to 4.
 */
namespace Talratra.AutomationServer.Core.Data
{
    public enum EnumWeekNumber
    {
        Last = 0,
        First,
        Second,
        Third,
        Fourth
    }
}
