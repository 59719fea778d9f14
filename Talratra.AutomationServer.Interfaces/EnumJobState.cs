/*
 * The states a job can be in, each with a fixed numeric value.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public enum EnumJobState
    {
        Created = 0,
        Running = 1,
        Finished = 2,
        Failed = 3,
        Edited = 4
    }
}
