/*
 * How often a job schedule repeats, including a single one-off run.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public enum EnumScheduleType
    {
        Daily = 0,
        Weekly = 1,
        Monthly = 2,
        Once = 3
    }
}
