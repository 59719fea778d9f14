/*
 * Shows and edits one job's schedule with WinForms controls placed at fixed positions.
 * ShowSchedule fills every control from a schedule object, and it prefills the lists that schedule
 * does not use from its start time. Save reads the controls back into a new schedule object of the
 * chosen interval type and stores it on the job together with that type. Picking another interval
 * or switching the Days option runs UpdateFields, which shows only the controls the type uses and
 * moves the weekday list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.GUI.Scheduler;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.GUI
{
    /// <summary>
    /// Edits a job's schedule: the interval type, the start date and time, and the fields of that
    /// type. A new control shows a single run (Once) starting now.
    /// </summary>
    public class uctJobScheduler : UserControl
    {
        /// <summary>
        /// DropDownList stops free text, so SelectedItem is always one of the ScheduleInfo entries
        /// that the ScheduleType property casts.
        /// </summary>
        private readonly ComboBox cmbInterval = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(110, 7), Width = 160 };
        private readonly DateTimePicker dtpStart = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = "yyyy-MM-dd HH:mm", Location = new Point(110, 35), Width = 160 };
        private readonly Label lblRepeat = new Label { Text = "Repeat every:", Location = new Point(10, 66), AutoSize = true };
        /// <summary>
        /// Minimum stays at its default of 0; Save casts the decimal value to int.
        /// </summary>
        private readonly NumericUpDown numRepeat = new NumericUpDown { Maximum = 1000000, Location = new Point(110, 63), Width = 80 };
        private readonly Label lblRepeatUnit = new Label { Location = new Point(195, 66), AutoSize = true };
        /// <summary>
        /// Both radio buttons share this control as their parent, so they act as one group. They
        /// sit at the same height as the repeat fields, which UpdateFields hides in Monthly mode.
        /// </summary>
        private readonly RadioButton rdbDays = new RadioButton { Text = "Days", Location = new Point(10, 63), AutoSize = true, Checked = true };
        private readonly RadioButton rdbWeekdays = new RadioButton { Text = "Week numbers and weekdays", Location = new Point(110, 63), AutoSize = true };
        private readonly CheckedListBox clbMonths = NewList(10);
        /// <summary>
        /// The day list and the week number list share one position; UpdateFields shows only one of
        /// them at a time.
        /// </summary>
        private readonly CheckedListBox clbDays = NewList(140);
        private readonly CheckedListBox clbWeekNumbers = NewList(140);
        private readonly CheckedListBox clbWeekdays = NewList(250);

        public uctJobScheduler()
        {
            Dock = DockStyle.Fill;
            Controls.Add(new Label { Text = "Interval:", Location = new Point(10, 10), AutoSize = true });
            Controls.Add(new Label { Text = "Start:", Location = new Point(10, 38), AutoSize = true });
            Controls.AddRange(new Control[] { cmbInterval, dtpStart, lblRepeat, numRepeat, lblRepeatUnit, rdbDays, rdbWeekdays, clbMonths, clbDays, clbWeekNumbers, clbWeekdays });
            cmbInterval.Items.AddRange(ScheduleInfo.IntervalList.ToArray());
            clbMonths.Items.AddRange(MonthInfo.MonthList.ToArray());
            clbDays.Items.AddRange(DayInfo.DayList.ToArray());
            // Both lists hold boxed enum values. Save casts the checked items back to the enums,
            // and Check matches them by value.
            clbWeekNumbers.Items.AddRange(Enum.GetValues(typeof(EnumWeekNumber)).Cast<object>().ToArray());
            clbWeekdays.Items.AddRange(Enum.GetValues(typeof(EnumWeekday)).Cast<object>().ToArray());
            // The handlers are attached before the first ShowSchedule, so selecting its interval
            // already lays out the fields.
            cmbInterval.SelectedIndexChanged += (s, e) => UpdateFields();
            rdbDays.CheckedChanged += (s, e) => UpdateFields();
            ShowSchedule(EnumScheduleType.Once, new ScheduleOnce { StartTime = DateTime.Now });
        }

        private static CheckedListBox NewList(int left) =>
            new CheckedListBox { Location = new Point(left, 92), Size = new Size(105, 200), CheckOnClick = true, IntegralHeight = false };

        /// <summary>
        /// Valid only once an item is selected; with none, SelectedItem is null and reading
        /// ScheduleType throws.
        /// </summary>
        private EnumScheduleType ScheduleType => ((ScheduleInfo)cmbInterval.SelectedItem).ScheduleType;

        public void LoadData(IJob job)
        {
            // A job without a schedule is shown as a single run starting now.
            ShowSchedule(job.ScheduleType, job.Schedule ?? new ScheduleOnce { StartTime = DateTime.Now });
        }

        public void Save(IJob job)
        {
            var start = dtpStart.Value;
            var repeat = (int)numRepeat.Value;
            // This query is lazy; it reads the checked weekdays when AddRange enumerates it.
            var weekdays = clbWeekdays.CheckedItems.Cast<EnumWeekday>();
            switch (ScheduleType)
            {
                case EnumScheduleType.Daily:
                    job.Schedule = new ScheduleDaily { StartTime = start, Repeat = repeat };
                    break;
                case EnumScheduleType.Weekly:
                    var weekly = new ScheduleWeekly { StartTime = start, Repeat = repeat };
                    weekly.Weekdays.AddRange(weekdays);
                    job.Schedule = weekly;
                    break;
                // Monthly takes no repeat count. Only the lists of the chosen option are filled,
                // so the other option's lists stay empty.
                case EnumScheduleType.Monthly:
                    var monthly = new ScheduleMonthly { StartTime = start, UseDays = rdbDays.Checked, UseWeekDays = rdbWeekdays.Checked };
                    monthly.Months.AddRange(clbMonths.CheckedItems.Cast<MonthInfo>().Select(m => m.Month));
                    if (monthly.UseDays)
                    {
                        monthly.Days.AddRange(clbDays.CheckedItems.Cast<DayInfo>().Select(d => d.Number));
                    }
                    else
                    {
                        monthly.WeekNumbers.AddRange(clbWeekNumbers.CheckedItems.Cast<EnumWeekNumber>());
                        monthly.Weekdays.AddRange(weekdays);
                    }
                    job.Schedule = monthly;
                    break;
                // Once and any other interval type become a ScheduleOnce with the repeat count.
                default:
                    job.Schedule = new ScheduleOnce { StartTime = start, Repeat = repeat };
                    break;
            }
            job.ScheduleType = ScheduleType;
        }

        /// <summary>
        /// Lists the schedule leaves unused are checked from the start date, so switching the type
        /// starts from a usable choice.
        /// </summary>
        private void ShowSchedule(EnumScheduleType scheduleType, ISchedule schedule)
        {
            // These defaults come from the start time. For example, a start on the 15th checks day
            // 15, its own month and its own weekday, with week number First. They remain for any
            // list the schedule does not set.
            var start = schedule.StartTime;
            IEnumerable<EnumWeekday> weekdays = new[] { (EnumWeekday)start.DayOfWeek };
            IEnumerable<EnumMonth> months = new[] { (EnumMonth)start.Month };
            IEnumerable<int> days = new[] { start.Day };
            IEnumerable<EnumWeekNumber> weekNumbers = new[] { EnumWeekNumber.First };
            bool useWeekdays = false;
            int repeat = 0;
            // Daily and Once supply only the repeat count, and Weekly adds its weekdays. Monthly
            // leaves repeat at 0 and, of days versus week numbers and weekdays, replaces only the
            // option it uses.
            switch (schedule)
            {
                case ScheduleDaily daily:
                    repeat = daily.Repeat;
                    break;
                case ScheduleWeekly weekly:
                    repeat = weekly.Repeat;
                    weekdays = weekly.Weekdays;
                    break;
                case ScheduleOnce once:
                    repeat = once.Repeat;
                    break;
                case ScheduleMonthly monthly:
                    months = monthly.Months;
                    useWeekdays = !monthly.UseDays;
                    days = monthly.UseDays ? monthly.Days : days;
                    weekdays = useWeekdays ? monthly.Weekdays : weekdays;
                    weekNumbers = useWeekdays ? monthly.WeekNumbers : weekNumbers;
                    break;
            }
            // Setting the interval raises SelectedIndexChanged and so runs UpdateFields before the
            // radio buttons change. A later change to rdbDays raises CheckedChanged and lays the
            // fields out again.
            cmbInterval.SelectedItem = ScheduleInfo.GetByType(scheduleType);
            dtpStart.Value = start;
            // NumericUpDown throws if the stored repeat count lies outside 0 to 1000000.
            numRepeat.Value = repeat;
            rdbWeekdays.Checked = useWeekdays;
            rdbDays.Checked = !useWeekdays;
            Check(clbWeekdays, weekdays.Cast<object>());
            // Months and days are matched by their Month and Number values, and the matching
            // entries of the shared lists are checked.
            Check(clbMonths, MonthInfo.MonthList.Where(m => months.Contains(m.Month)));
            Check(clbDays, DayInfo.DayList.Where(d => days.Contains(d.Number)));
            Check(clbWeekNumbers, weekNumbers.Cast<object>());
        }

        /// <summary>
        /// Every entry is set, so checks left from an earlier schedule are cleared. An entry ends
        /// up checked only if it equals one of the items.
        /// </summary>
        private static void Check(CheckedListBox list, IEnumerable<object> items)
        {
            for (int i = 0; i < list.Items.Count; i++)
            {
                list.SetItemChecked(i, items.Contains(list.Items[i]));
            }
        }

        private void UpdateFields()
        {
            var type = ScheduleType;
            bool monthly = type == EnumScheduleType.Monthly;
            lblRepeat.Visible = numRepeat.Visible = lblRepeatUnit.Visible = !monthly;
            // Once and any type other than Daily or Weekly count the repeat in minutes.
            lblRepeatUnit.Text = type == EnumScheduleType.Daily ? "days" : type == EnumScheduleType.Weekly ? "weeks" : "minutes";
            rdbDays.Visible = rdbWeekdays.Visible = clbMonths.Visible = monthly;
            clbDays.Visible = monthly && rdbDays.Checked;
            clbWeekNumbers.Visible = monthly && rdbWeekdays.Checked;
            // The weekday list serves both Weekly and the monthly week-number option.
            clbWeekdays.Visible = type == EnumScheduleType.Weekly || clbWeekNumbers.Visible;
            // In Weekly mode the months and days lists are hidden, so the weekday list moves to
            // the left edge. In Monthly mode it sits beside the week numbers at 140.
            clbWeekdays.Left = monthly ? 250 : 10;
        }
    }
}
