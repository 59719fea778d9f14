/*
 * Contract for code that says which job types it supports and runs a job, with cancellation.
 */
using System.Threading;

namespace Talratra.AutomationServer.Interfaces
{
    public interface IJobHandler
    {
        bool CanExectue(string jobType);
        bool Execute(IJob job, CancellationToken cancellationToken, out string result);
    }
}
