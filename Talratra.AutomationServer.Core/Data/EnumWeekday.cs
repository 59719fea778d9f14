/*
 * Days of the week, numbered 0 for Sunday through 6 for Saturday.
 */
namespace Talratra.AutomationServer.Core.Data
{
    public enum EnumWeekday
    {
        Sunday = 0,
        Monday,
        Tuesday,
        Wednesday,
        Thursday,
        Friday,
        Saturday
    }
}
