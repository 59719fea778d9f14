/*
 * Runs TESTJOB jobs by sleeping in one-second steps for the seconds given in the job's
 * ExecutionTime property, stopping early on cancellation. It reports success and a result message
 * through the out parameter.
 */
using System;
using System.Linq;
using System.Threading;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.TestJob
{
    [JobHandler]
    public class TestJobHandler : IJobHandler
    {
        #region Implementation of IJobHandler

        /// <summary>
        /// ExecutionTime property name
        /// </summary>
        private const string ExecutionTimeProperty = "ExecutionTime";

        public bool CanExectue(string jobType)
        {
            // Case is ignored, so "testjob" also matches; a null jobType returns false.
            return String.Equals(jobType, "TESTJOB", StringComparison.OrdinalIgnoreCase);
        }

        public bool Execute(IJob job, CancellationToken cancellationToken, out string result)
        {
            bool success = false;
            var resultmsg = "";
            try
            {
                var execTime = job.PropertyValues.Where(v => v.PropertyName == ExecutionTimeProperty).FirstOrDefault();
                // With no ExecutionTime property, the method returns false with an empty result.
                if (execTime != null)
                {
                    double sleepTime = (double)execTime.Value;
                    int i = 0;
                    // The loop sleeps at least once, so zero still takes one second, and 2.5
                    // sleeps three times. Cancellation is seen only between sleeps.
                    do
                    {
                        Thread.Sleep(1000);
                        i++;
                    } while (i < sleepTime & !cancellationToken.IsCancellationRequested);
                    // A cancellation during the last sleep still reports failure.
                    if (cancellationToken.IsCancellationRequested)
                    {
                        resultmsg = "Cancled.";
                    }
                    else
                    {
                        success = true;
                        resultmsg = "OK";
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as a failed cast of the value, returns false with its
                // message.
                resultmsg = ex.Message;
            }
            result = resultmsg;
            return success;
        }

        #endregion
    }
}
