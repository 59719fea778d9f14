/*
 * These tests exercise XMLDatahandler against a throwaway database file, checking that jobs
 * round-trip, that GetNextJob picks the right job, which state changes are allowed, and how
 * repeats, deletes and purges behave. The shared helpers build a TestJob definition list and
 * one-time jobs with an ExecutionTime value. Most assertions go through a freshly opened handler,
 * so they check what was written to the file rather than one instance's memory. Each test gets its
 * own file, and Dispose deletes it afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Talratra.AutomationServer.Core;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.Interfaces;
using Talratra.AutomationServer.TestJob;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    public class XMLDatahandlerTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new class instance for every test, so the GUID file name gives each test
        /// a separate database.
        /// </summary>
        private readonly string _file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".database");

        /// <summary>
        /// xUnit calls Dispose after each test, so no database file is left in the temp folder.
        /// </summary>
        public void Dispose() => File.Delete(_file);

        /// <summary>
        /// The handler is given these definitions so it can resolve the "TESTJOB" id of stored
        /// jobs; the definition is initialised with a PropertyFactory before it is handed over.
        /// </summary>
        internal static List<IJobDefinition> Definitions()
        {
            var definition = new TestJobDefinition();
            definition.Init(new PropertyFactory());
            return new List<IJobDefinition> { definition };
        }

        /// <summary>
        /// The returned job runs once at start, and repeatMinutes sets how many minutes later its
        /// follow-up is scheduled, as the repeat test shows (5 gives start plus five minutes).
        /// InitExecutionTime is called before returning, so Execution is already set when the job
        /// is submitted.
        /// </summary>
        internal static Job NewJob(DateTime start, int repeatMinutes)
        {
            var job = new Job { JobDefinitionId = "TESTJOB", ScheduleType = EnumScheduleType.Once, Schedule = new ScheduleOnce { StartTime = start, Repeat = repeatMinutes } };
            job.PropertyValues.Add(new PropertyValue("ExecutionTime", 1d));
            job.InitExecutionTime();
            return job;
        }

        /// <summary>
        /// Every call builds a new handler that reads the file again.
        /// </summary>
        private XMLDatahandler Open() => new XMLDatahandler(_file, Definitions());

        [Fact]
        public void SubmittedJobComesBackFromTheFileWithScheduleAndValues()
        {
            var start = new DateTime(2026, 3, 1, 8, 30, 0);
            var schedule = new ScheduleMonthly { StartTime = start, UseWeekDays = true };
            schedule.Months.AddRange(new[] { EnumMonth.March, EnumMonth.June });
            schedule.WeekNumbers.Add(EnumWeekNumber.Second);
            schedule.Weekdays.AddRange(new[] { EnumWeekday.Monday, EnumWeekday.Friday });
            var job = new Job { JobDefinitionId = "TESTJOB", ScheduleType = EnumScheduleType.Monthly, Schedule = schedule };
            job.PropertyValues.Add(new PropertyValue("ExecutionTime", 12d));
            job.InitExecutionTime();
            Open().SubmitJob(job);

            // The job is reloaded through a second handler, so every field below must have
            // survived the write to the file and the read back.
            var loaded = Open().GetJobList(10).Single();
            Assert.Equal(job.Id, loaded.Id);
            Assert.Equal(EnumJobState.Created, loaded.State);
            Assert.Equal(start, loaded.Execution);
            var monthly = Assert.IsType<ScheduleMonthly>(loaded.Schedule);
            Assert.Equal(start, monthly.StartTime);
            Assert.Equal(schedule.Months, monthly.Months);
            Assert.Equal(schedule.Weekdays, monthly.Weekdays);
            Assert.Equal(schedule.WeekNumbers, monthly.WeekNumbers);
            Assert.True(monthly.UseWeekDays);
            Assert.False(monthly.UseDays);
            Assert.Equal(12d, loaded.PropertyValues.Single(v => v.PropertyName == "ExecutionTime").Value);
        }

        [Fact]
        public void GetNextJobHandsOutOnlyADueCreatedJobAndMarksItRunning()
        {
            var handler = Open();
            var later = NewJob(DateTime.Now.AddHours(1), 0);
            var edited = NewJob(DateTime.Now.AddMinutes(-2), 0);
            var due = NewJob(DateTime.Now.AddMinutes(-1), 0);
            handler.SubmitJob(later);
            handler.SubmitJob(edited);
            handler.SubmitJob(due);
            // The edited job is the oldest one due, so skipping it shows that GetNextJob only
            // takes Created jobs; the later job is not due yet.
            Assert.True(handler.ChangeJobState(edited, EnumJobState.Edited));

            var next = handler.GetNextJob();
            Assert.Equal(due.Id, next.Id);
            Assert.Equal(EnumJobState.Running, next.State);
            Assert.NotNull(next.Started);
            // The due job is now Running, and the two remaining jobs are Edited or in the future,
            // so nothing is handed out.
            Assert.Null(handler.GetNextJob());
            Assert.Equal(EnumJobState.Running, Open().GetJobList(0).Single(j => j.Id == due.Id).State);
        }

        [Fact]
        public void ChangeJobStateAllowsOnlyTheListedMoves()
        {
            var handler = Open();
            var job = NewJob(DateTime.Now, 0);
            handler.SubmitJob(job);
            // Each step traces the allowed moves: Created cannot go to Finished, Edited cannot go
            // to Running, and Running and Failed cannot go back to Created.
            Assert.False(handler.ChangeJobState(job, EnumJobState.Finished));
            Assert.True(handler.ChangeJobState(job, EnumJobState.Edited));
            Assert.False(handler.ChangeJobState(job, EnumJobState.Running));
            Assert.True(handler.ChangeJobState(job, EnumJobState.Created));
            Assert.True(handler.ChangeJobState(job, EnumJobState.Running));
            Assert.False(handler.ChangeJobState(job, EnumJobState.Created));
            Assert.True(handler.ChangeJobState(job, EnumJobState.Failed, "broken"));
            Assert.False(handler.ChangeJobState(job, EnumJobState.Created));
            var stored = Open().GetJobList(0).Single();
            Assert.Equal(EnumJobState.Failed, stored.State);
            Assert.Equal("broken", stored.Result);
        }

        [Fact]
        public void FinishingARepeatingJobSavesItsNextRunAndFailingDoesNot()
        {
            var handler = Open();
            // A start one minute in the past makes the job due, and repeating every 5 minutes
            // should schedule the next run at start plus 5, within one second.
            var start = DateTime.Now.AddMinutes(-1);
            var finished = NewJob(start, 5);
            handler.SubmitJob(finished);
            handler.ChangeJobState(handler.GetNextJob(), EnumJobState.Finished, "OK");
            // The finished run stays in the list, and a new Created job carries the next run time
            // and a copy of the ExecutionTime value.
            var next = Open().GetJobList(10).Single(j => j.State == EnumJobState.Created);
            Assert.Equal(start.AddMinutes(5), next.Execution.Value, TimeSpan.FromSeconds(1));
            Assert.Equal(1d, next.PropertyValues.Single().Value);

            // The follow-up is deleted so the check below only sees what a failed run produces.
            handler.DeleteJob(next);
            handler.SubmitJob(NewJob(start, 5));
            handler.ChangeJobState(handler.GetNextJob(), EnumJobState.Failed, "no");
            Assert.DoesNotContain(Open().GetJobList(10), j => j.State == EnumJobState.Created);
        }

        [Fact]
        public void DeleteJobAndPurgeJobListRemoveRowsFromTheFile()
        {
            var handler = Open();
            var kept = NewJob(DateTime.Now.AddHours(1), 0);
            var deleted = NewJob(DateTime.Now.AddHours(1), 0);
            // This is the only due job, so GetNextJob hands it out and it ends up Failed.
            var failed = NewJob(DateTime.Now.AddMinutes(-1), 0);
            foreach (var job in new[] { kept, deleted, failed })
            {
                handler.SubmitJob(job);
            }
            handler.ChangeJobState(handler.GetNextJob(), EnumJobState.Failed, "no");
            // Reopening checks that the delete works on a list freshly loaded from the file.
            handler = Open();
            handler.DeleteJob(deleted);
            Assert.Equal(2, handler.GetJobList(10).Count);
            Assert.Equal(2, Open().GetJobList(10).Count);

            // The purge drops the Failed job and keeps the pending one, both in memory and in the
            // file.
            handler.PurgeJobList();
            Assert.Equal(kept.Id, handler.GetJobList(10).Single().Id);
            Assert.Equal(kept.Id, Open().GetJobList(10).Single().Id);
        }
    }
}
