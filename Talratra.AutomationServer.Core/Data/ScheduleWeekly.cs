/*
 * Computes the next run of a weekly schedule from StartTime, Repeat and the selected weekdays,
 * using StartTime alone and not the current time. Repeat of zero or less gives no next run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class ScheduleWeekly : ISchedule
    {
        public DateTime StartTime { get; set; }

        public int Repeat { get; set; }

        public List<EnumWeekday> Weekdays { get; private set; } = new List<EnumWeekday>();

        public DateTime? NextStartTime()
        {
            DateTime? result = null;

            // Wenn Repeat größer 0, dann ist der Eintrag für Wiederholung eingetragen
            if (Repeat > 0)
            {
                // Prüfe, ob an diesem Tag noch was zu tun ist
                var values = Weekdays.Where(wd => (int)wd > (int)StartTime.DayOfWeek).ToList();

                if(values.Count > 0)
                {
                    // Offset to the nearest later selected weekday in the same week, with both
                    // days compared by number.
                    var day = (int)values.OrderBy(wd => (int)wd).FirstOrDefault() - (int)StartTime.DayOfWeek;

                    result = StartTime.AddDays(day);
                }
                else
                {
                    var day = (int)Weekdays.OrderBy(wd => (int)wd).FirstOrDefault() - (int) StartTime.DayOfWeek;

                    // If the enum numbers match DayOfWeek, a Friday (5) start with Monday (1) and
                    // Repeat 2 gives 1 - 5 + 14 = 10 days.
                    result = StartTime.AddDays(day + (Repeat*7));
                }                
            }
            return result;
        }

        /// <summary>
        /// Aktuelle Clone.
        /// </summary>
        public ISchedule Clone(DateTime nextStartTime)
        {
            var result = new ScheduleWeekly { StartTime = nextStartTime, Repeat = Repeat };
            // The weekdays are copied into the clone's own list.
            result.Weekdays.AddRange(Weekdays);

            return result;
        }
    }
}
