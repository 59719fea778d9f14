/*
 * Tests for the job dialog, the schedule editor and the job list, all driven through their Windows
 * Forms controls without a user. Each test finds child controls by type with the recursive All
 * helper, sets their values, and checks what Save writes into a Job or what LoadData puts back.
 * The job definitions come from XMLDatahandlerTests.Definitions, which supplies the TESTJOB
 * definition. The list test runs a real AutomationServer on a temporary XML file and pumps the
 * message loop until the list has filled.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Talratra.AutomationServer.Core;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.GUI;
using Talratra.AutomationServer.GUI.Scheduler;
using Talratra.AutomationServer.Interfaces;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    public class GuiTests
    {
        /// <summary>
        /// Depth first over the whole control tree, so controls nested in panels or user controls
        /// are found; the root itself is never included.
        /// </summary>
        internal static IEnumerable<T> All<T>(Control root) where T : Control =>
            root.Controls.Cast<Control>().SelectMany(c => (c is T t ? new[] { t } : new T[0]).Concat(All<T>(c)));

        [Fact]
        public void JobDialogSavesTheEditedValueAndScheduleAndLoadsThemAgain()
        {
            // A fresh Job with no definition, values or schedule, so each asserted field can only
            // have come from Save.
            var job = new Job();
            using (var form = new frmJob())
            {
                // Init must run before the controls are looked up, since the editors for the
                // definition's properties are searched for right after it.
                form.Init(XMLDatahandlerTests.Definitions());
                var scheduler = All<uctJobScheduler>(form).Single();
                // The only NumericUpDown whose direct parent is not the scheduler is the editor of
                // the definition's ExecutionTime property; the scheduler's repeat box is its
                // direct child.
                All<NumericUpDown>(form).Single(n => !(n.Parent is uctJobScheduler)).Value = 12;
                // Choosing Daily in the schedule type box makes the scheduler's single
                // NumericUpDown the daily repeat count that is set next.
                All<ComboBox>(scheduler).Single().SelectedItem = ScheduleInfo.GetByType(EnumScheduleType.Daily);
                All<NumericUpDown>(scheduler).Single().Value = 3;
                form.Save(job);
            }
            Assert.Equal("TESTJOB", job.JobDefinitionId);
            Assert.Equal(12d, job.PropertyValues.Single(v => v.PropertyName == "ExecutionTime").Value);
            Assert.Equal(EnumScheduleType.Daily, job.ScheduleType);
            Assert.Equal(3, Assert.IsType<ScheduleDaily>(job.Schedule).Repeat);

            // A second dialog loads the saved job, so the values below can only have come from
            // LoadData rather than from controls left over from the first one.
            using (var form = new frmJob())
            {
                form.Init(XMLDatahandlerTests.Definitions());
                form.LoadData(job);
                Assert.Equal(12, All<NumericUpDown>(form).Single(n => !(n.Parent is uctJobScheduler)).Value);
                var copy = new Job();
                form.Save(copy);
                Assert.Equal(12d, copy.PropertyValues.Single().Value);
                Assert.Equal(3, Assert.IsType<ScheduleDaily>(copy.Schedule).Repeat);
                // A definition id that Definitions does not hold; loading and saving again must
                // keep this id rather than replace it with another definition's.
                job.JobDefinitionId = "GONE";
                form.LoadData(job);
                form.Save(job);
                Assert.Equal("GONE", job.JobDefinitionId);
            }
        }

        [Fact]
        public void SchedulerSavesAndLoadsEachScheduleType()
        {
            // A fixed start time, so the schedules compared below do not depend on the clock.
            var start = new DateTime(2026, 5, 4, 7, 30, 0);
            var weekly = new ScheduleWeekly { StartTime = start, Repeat = 2 };
            weekly.Weekdays.AddRange(new[] { EnumWeekday.Tuesday, EnumWeekday.Friday });
            var byDays = new ScheduleMonthly { StartTime = start, UseDays = true };
            byDays.Months.AddRange(new[] { EnumMonth.May, EnumMonth.July });
            byDays.Days.AddRange(new[] { 3, -1 });
            var byWeeks = new ScheduleMonthly { StartTime = start, UseWeekDays = true };
            byWeeks.Months.Add(EnumMonth.June);
            byWeeks.WeekNumbers.AddRange(new[] { EnumWeekNumber.First, EnumWeekNumber.Last });
            byWeeks.Weekdays.Add(EnumWeekday.Monday);
            // Monthly appears twice, once by days of the month and once by week numbers, since
            // both modes are saved under the same schedule type.
            var cases = new (EnumScheduleType, ISchedule)[] { (EnumScheduleType.Daily, new ScheduleDaily { StartTime = start, Repeat = 4 }),
                (EnumScheduleType.Weekly, weekly), (EnumScheduleType.Monthly, byDays), (EnumScheduleType.Monthly, byWeeks),
                (EnumScheduleType.Once, new ScheduleOnce { StartTime = start, Repeat = 15 }) };
            foreach (var (type, schedule) in cases)
            {
                using (var scheduler = new uctJobScheduler())
                {
                    scheduler.LoadData(new Job { ScheduleType = type, Schedule = schedule });
                    var job = new Job();
                    scheduler.Save(job);
                    Assert.Equal(type, job.ScheduleType);
                    Assert.Equal(schedule.StartTime, job.Schedule.StartTime);
                    // Clone(start) is compared rather than the original, so both sides compute
                    // their next run the same way from the same start.
                    Assert.Equal(schedule.Clone(start).NextStartTime(), job.Schedule.NextStartTime());
                }
            }
            // Only the byWeeks case sets UseWeekDays, so the saved flags must come back as days
            // off and week days on.
            var monthly = (ScheduleMonthly)Save(byWeeks);
            Assert.Equal((false, true), (monthly.UseDays, monthly.UseWeekDays));
            // The week numbers and days are compared sorted, since the check is on the set of
            // values, not their order; the weekdays below are compared in their given order.
            Assert.Equal(byWeeks.WeekNumbers.OrderBy(n => n), monthly.WeekNumbers.OrderBy(n => n));
            Assert.Equal(new[] { -1, 3 }, ((ScheduleMonthly)Save(byDays)).Days.OrderBy(d => d));
            Assert.Equal(weekly.Weekdays, ((ScheduleWeekly)Save(weekly)).Weekdays);
        }

        /// <summary>
        /// Loads a schedule into a new scheduler and saves it back into the same job, so
        /// job.Schedule is replaced by the schedule the control builds. Any schedule that is not
        /// weekly is given the Monthly type, so only weekly and monthly schedules are passed in.
        /// </summary>
        private static ISchedule Save(ISchedule schedule)
        {
            using (var scheduler = new uctJobScheduler())
            {
                var job = new Job { ScheduleType = schedule is ScheduleWeekly ? EnumScheduleType.Weekly : EnumScheduleType.Monthly, Schedule = schedule };
                scheduler.LoadData(job);
                scheduler.Save(job);
                return job.Schedule;
            }
        }

        [Fact]
        public void NewSchedulerRunsOnceNow()
        {
            var job = new Job();
            // A scheduler that never had LoadData called; its defaults give a single run at the
            // current time with no repeat.
            new uctJobScheduler().Save(job);
            Assert.Equal(EnumScheduleType.Once, job.ScheduleType);
            // The tolerance allows for the time between the control taking the clock and this
            // assertion.
            Assert.Equal(DateTime.Now, job.Schedule.StartTime, TimeSpan.FromMinutes(1));
            Assert.Null(job.Schedule.NextStartTime());
        }

        [Fact]
        public void JobListShowsSubmittedJobsByItselfAndRaisesSelectionChanged()
        {
            // A new Guid in the name keeps each run on a file of its own, which is deleted at the
            // end.
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".database");
            var server = new Core.AutomationServer();
            server.Init(new ServerSettings { DatabaseMode = EnumDatabaseMode.XML, XMLDatabaseFileName = file }, XMLDatahandlerTests.Definitions());
            using (var form = new Form())
            {
                var view = new uctViewList();
                form.Controls.Add(view);
                // The form is shown so the list view gets a handle and can take items and
                // selection events.
                form.Show();
                var selected = new List<IJob>();
                // Subscribed before Init so no event the view raises is missed; each raised job,
                // including null, is recorded in order.
                view.SelectionChanged += selected.Add;
                view.Init(server);
                // A job starting an hour ahead and not repeating, so it stays in the Created state
                // for the whole test.
                var job = XMLDatahandlerTests.NewJob(DateTime.Now.AddHours(1), 0);
                server.Datahandler.SubmitJob(job);
                var list = All<ListView>(view).Single();
                var until = DateTime.Now.AddSeconds(3);
                // The view fills the list on its own after the submit, so the message loop is
                // pumped for up to three seconds until an item appears.
                while (list.Items.Count == 0 && DateTime.Now < until)
                {
                    Application.DoEvents();
                }
                // The first three columns show the definition id, the job state and the schedule
                // type.
                Assert.Equal(new[] { "TESTJOB", "Created", "Once" }, list.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Take(3).Select(s => s.Text));
                selected.Clear();
                list.Items[0].Selected = true;
                Assert.Equal(job.Id, selected.Last().Id);
                // Refreshing the list must keep the selected item selected.
                view.RefreshList();
                Assert.True(list.Items[0].Selected);
                list.Items[0].Selected = false;
                // Clearing the selection raises the event with null rather than leaving the last
                // job in place.
                Assert.Null(selected.Last());
            }
            File.Delete(file);
        }
    }
}
