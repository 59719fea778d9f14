/*
 * Checks that TestJobHandler accepts the "testjob" id, runs a job carrying an ExecutionTime value
 * to an "OK" result, and rejects a job without one.
 */
using System;
using System.Threading;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.TestJob;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    public class TestJobTests
    {
        [Fact]
        public void HandlerRunsATestJobWithItsExecutionTime()
        {
            var handler = new TestJobHandler();
            Assert.True(handler.CanExectue("testjob"));
            var job = XMLDatahandlerTests.NewJob(DateTime.Now, 0);
            Assert.True(handler.Execute(job, CancellationToken.None, out var result));
            Assert.Equal("OK", result);

            // A job holding only its definition id, with no property values and no
            // InitExecutionTime call, is expected to fail with an empty result.
            Assert.False(handler.Execute(new Job { JobDefinitionId = "TESTJOB" }, CancellationToken.None, out result));
            Assert.Equal("", result);
        }
    }
}
