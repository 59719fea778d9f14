/*
 * States of a job task, which ends either finished or failed.
 */
namespace Talratra.AutomationServer.Service {
    public enum EnumJobTaskState {
        Running = 0,
        Stopping,
        Finished,
        Failed
    }
}
