/*
 * Builds small fixed lists of display entries for schedule types, days of the month and months,
 * each pairing a text label with the value that goes with it. Each list is created on the first
 * read of its static property, and the same list instance is returned after that. Constructors are
 * private, so the entries in these lists are the only instances. ToString returns the label, so an
 * entry shows as its label wherever it is turned into text.
 */
using System.Collections.Generic;
using System.Linq;

using Talratra.AutomationServer.Core;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.GUI.Scheduler
{
    public class ScheduleInfo
    {
        /// <summary>
        /// Stays null until IntervalList is first read, then holds the one shared list.
        /// </summary>
        private static List<ScheduleInfo> _intervalList;

        public static List<ScheduleInfo> IntervalList 
        { 
            get
            {
                // The order of Add calls is the list order: Daily, Weekly, Monthly, Once.
                if (_intervalList == null)
                {
                    _intervalList = new List<ScheduleInfo>();
                    _intervalList.Add(new ScheduleInfo("Daily", EnumScheduleType.Daily));
                    _intervalList.Add(new ScheduleInfo("Weekly", EnumScheduleType.Weekly));
                    _intervalList.Add(new ScheduleInfo("Monthly", EnumScheduleType.Monthly));
                    _intervalList.Add(new ScheduleInfo("Once", EnumScheduleType.Once));
                }

                return _intervalList; 
            }
        }

        /// <summary>
        /// Private, so only the four entries built in IntervalList exist.
        /// </summary>
        private ScheduleInfo(string displayName, EnumScheduleType intervalType)
        {
            this.DisplayName = displayName;
            this.ScheduleType = intervalType;
        }

        public string DisplayName { get; private set; }

        public EnumScheduleType ScheduleType { get; private set; }

        public static ScheduleInfo GetByType(EnumScheduleType scheduleType)
        {
            // Searches the four entries in order and returns the first match, or null when no
            // entry has the given type.
            return IntervalList.Where(s => s.ScheduleType == scheduleType).FirstOrDefault();
        }

        /// <summary>
        /// Returns the label, for example "Weekly", rather than the type name.
        /// </summary>
        public override string ToString()
        {
            return this.DisplayName;
        }        
    }

    public class DayInfo
    {
        /// <summary>
        /// Stays null until DayList is first read.
        /// </summary>
        private static List<DayInfo> _dayList;

        public static List<DayInfo> DayList
        {
            get
            {
                if (_dayList == null)
                {
                    _dayList = new List<DayInfo>();
                    // Adds days 1 through 31, each labelled with its own number, for example "7"
                    // with Number 7.
                    for (int d = 1; d <= 31; d++)
                    {
                        _dayList.Add(new DayInfo(d.ToString(), d));
                    }

                    // "Last" takes Number -1, outside 1 to 31, so it can't be confused with a real
                    // day; the list ends up with 32 entries.
                    _dayList.Add(new DayInfo("Last", -1));
                }

                return _dayList;
            }
        }

        private DayInfo(string displayName, int number)
        {
            this.DisplayName = displayName;
            this.Number = number;
        }

        public string DisplayName { get; private set; }

        public int Number { get; private set; }

        /// <summary>
        /// Returns the label, so day 7 shows as "7" and the last entry shows as "Last".
        /// </summary>
        public override string ToString()
        {
            return this.DisplayName;
        }
    }

    public class MonthInfo
    {
        private static List<MonthInfo> _monthList;

        public static List<MonthInfo> MonthList
        {
            get
            {
                // Adds the twelve months in calendar order, January first.
                if (_monthList == null)
                {
                    _monthList = new List<MonthInfo>();
                    _monthList.Add(new MonthInfo("January", EnumMonth.January));
                    _monthList.Add(new MonthInfo("February", EnumMonth.February));
                    _monthList.Add(new MonthInfo("March", EnumMonth.March));
                    _monthList.Add(new MonthInfo("April", EnumMonth.April));
                    _monthList.Add(new MonthInfo("May", EnumMonth.May));
                    _monthList.Add(new MonthInfo("June", EnumMonth.June));
                    _monthList.Add(new MonthInfo("July", EnumMonth.July));
                    _monthList.Add(new MonthInfo("August", EnumMonth.August));
                    _monthList.Add(new MonthInfo("September", EnumMonth.September));
                    _monthList.Add(new MonthInfo("October", EnumMonth.October));
                    _monthList.Add(new MonthInfo("November", EnumMonth.November));
                    _monthList.Add(new MonthInfo("December", EnumMonth.December));
                }

                return _monthList;
            }
        }

        /// <summary>
        /// Private, so only the twelve entries built in MonthList exist.
        /// </summary>
        private MonthInfo(string displayName, EnumMonth month)
        {
            this.DisplayName = displayName;
            this.Month = month;
        }

        public string DisplayName { get; private set; }

        public EnumMonth Month { get; private set; }

        public override string ToString()
        {
            return this.DisplayName;
        }
    }
}
