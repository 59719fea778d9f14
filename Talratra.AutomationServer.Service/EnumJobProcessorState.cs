/*
 * Lifecycle states of the job processor: running, stopping, then stopped.
 */
namespace Talratra.AutomationServer.Service {
    public enum EnumJobProcessorState {
        Running = 0,
        Stopping,
        Stopped
    }
}
