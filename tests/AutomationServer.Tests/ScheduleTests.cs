/*
 * Tests of how each schedule type computes its next start time, with traced dates for the daily,
 * weekly, monthly and once schedules. Clone(t) gives a copy of the schedule whose next run is
 * computed from the time t, so several steps of one schedule can be checked in a row.
 */
using System;
using System.Linq;
using Talratra.AutomationServer.Core.Data;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    public class ScheduleTests
    {
        [Fact]
        public void DailyStepsWholeDaysFromTheStartPastNow()
        {
            var start = DateTime.Now.AddDays(-4);
            // With a start four days ago and a repeat of three days, the runs fall at plus three
            // and plus six days; plus six is the first after now.
            Assert.Equal(start.AddDays(6), new ScheduleDaily { StartTime = start, Repeat = 3 }.NextStartTime());
            // A repeat of zero means the start is the only run, so there is no next one.
            Assert.Null(new ScheduleDaily { StartTime = start, Repeat = 0 }.NextStartTime());
        }

        [Fact]
        public void WeeklyTakesTheNextWeekdayOrTheFirstOneRepeatWeeksLater()
        {
            var monday = new DateTime(2026, 1, 5, 9, 0, 0);
            var schedule = new ScheduleWeekly { StartTime = monday, Repeat = 2 };
            schedule.Weekdays.AddRange(new[] { EnumWeekday.Monday, EnumWeekday.Wednesday });
            // From Monday the next selected weekday in the same week is Wednesday, two days later.
            Assert.Equal(monday.AddDays(2), schedule.NextStartTime());
            // After Wednesday no selected day is left in that week, so the next run is Monday two
            // weeks on: plus fourteen days.
            Assert.Equal(monday.AddDays(14), schedule.Clone(monday.AddDays(2)).NextStartTime());
        }

        [Fact]
        public void MonthlyDaysTakeTheNextDayOrTheFirstDayOfTheNextMonth()
        {
            var schedule = new ScheduleMonthly { StartTime = new DateTime(2026, 1, 10, 8, 0, 0), UseDays = true };
            schedule.Months.AddRange(new[] { EnumMonth.January, EnumMonth.March });
            schedule.Days.AddRange(new[] { 20, 5 });
            // January 20 is the next selected day after January 10 in the same month; the time of
            // day, 8:00, is kept.
            Assert.Equal(new DateTime(2026, 1, 20, 8, 0, 0), schedule.NextStartTime());
            // February is not selected, so after January 20 the next run is the first selected
            // day, 5, in March.
            Assert.Equal(new DateTime(2026, 3, 5, 8, 0, 0), schedule.Clone(new DateTime(2026, 1, 20, 8, 0, 0)).NextStartTime());
            // After March 20 the next selected month is January of the following year.
            Assert.Equal(new DateTime(2027, 1, 5, 8, 0, 0), schedule.Clone(new DateTime(2026, 3, 20, 8, 0, 0)).NextStartTime());
        }

        [Fact]
        public void MonthlyDayMinusOneIsTheLastDayOfTheMonth()
        {
            var schedule = new ScheduleMonthly { StartTime = new DateTime(2026, 2, 10, 8, 0, 0), UseDays = true };
            schedule.Months.AddRange(new[] { EnumMonth.February, EnumMonth.April });
            schedule.Days.AddRange(new[] { -1, 12 });
            Assert.Equal(new DateTime(2026, 2, 12, 8, 0, 0), schedule.NextStartTime());
            // Day -1 in February 2026 is the 28th, since 2026 is not a leap year.
            Assert.Equal(new DateTime(2026, 2, 28, 8, 0, 0), schedule.Clone(new DateTime(2026, 2, 12, 8, 0, 0)).NextStartTime());
            Assert.Equal(new DateTime(2026, 4, 12, 8, 0, 0), schedule.Clone(new DateTime(2026, 2, 28, 8, 0, 0)).NextStartTime());
            schedule.Days.Remove(12);
            // With only -1 left, the run after February is the last day of April, the 30th.
            Assert.Equal(new DateTime(2026, 4, 30, 8, 0, 0), schedule.Clone(new DateTime(2026, 2, 28, 8, 0, 0)).NextStartTime());
        }

        [Fact]
        public void MonthlyDaysRunOnlyInSelectedMonthsThatHoldTheDay()
        {
            var schedule = new ScheduleMonthly { StartTime = new DateTime(2026, 1, 31, 8, 0, 0), UseDays = true };
            schedule.Months.AddRange(new[] { EnumMonth.January, EnumMonth.February, EnumMonth.March });
            schedule.Days.Add(31);
            // February has no 31st, so it is skipped and the next run after January 31 is March
            // 31.
            Assert.Equal(new DateTime(2026, 3, 31, 8, 0, 0), schedule.NextStartTime());
            schedule.Months.Remove(EnumMonth.January);
            // Without January, the run after March 31, 2026 is March 31, 2027, since February
            // never holds day 31.
            Assert.Equal(new DateTime(2027, 3, 31, 8, 0, 0), schedule.Clone(new DateTime(2026, 3, 31, 8, 0, 0)).NextStartTime());
            schedule.Days.Add(20);
            Assert.Equal(new DateTime(2026, 2, 20, 8, 0, 0), schedule.Clone(new DateTime(2026, 1, 10, 8, 0, 0)).NextStartTime());
            schedule.Days.Remove(20);
            schedule.Months.Remove(EnumMonth.March);
            // With February the only month and 31 the only day, no date can ever match, so there
            // is no next run.
            Assert.Null(schedule.Clone(new DateTime(2026, 2, 10, 8, 0, 0)).NextStartTime());
        }

        [Fact]
        public void MonthlyWeekNumbersTakeTheNextFirstAndLastWeekdayAfterNow()
        {
            var schedule = new ScheduleMonthly { StartTime = DateTime.Today, UseWeekDays = true };
            schedule.Months.AddRange(Enum.GetValues(typeof(EnumMonth)).Cast<EnumMonth>());
            schedule.WeekNumbers.AddRange(new[] { EnumWeekNumber.First, EnumWeekNumber.Last });
            schedule.Weekdays.Add(EnumWeekday.Friday);
            // The expected date is found by brute force: the first Friday after today, up to 400
            // days ahead, that falls in the first seven days of its month or in the last seven.
            var expected = Enumerable.Range(1, 400).Select(d => DateTime.Today.AddDays(d))
                .First(d => d.DayOfWeek == DayOfWeek.Friday && (d.Day <= 7 || d.AddDays(7).Month != d.Month));
            Assert.Equal(expected, schedule.NextStartTime());
        }

        [Fact]
        public void OnceRepeatsInMinutesOrRunsOnlyOnce()
        {
            var start = DateTime.Now.AddMinutes(-31);
            // Runs fall at 15, 30 and 45 minutes after a start 31 minutes ago; 45 is the first one
            // after now.
            Assert.Equal(start.AddMinutes(45), new ScheduleOnce { StartTime = start, Repeat = 15 }.NextStartTime());
            Assert.Null(new ScheduleOnce { StartTime = start, Repeat = 0 }.NextStartTime());
        }
    }
}
