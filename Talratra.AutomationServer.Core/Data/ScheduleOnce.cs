using System;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class ScheduleOnce : ISchedule
    {
        /// <summary>
        /// Zeitpunkt des ersten Aufrufes.
        /// </summary>
        public DateTime StartTime { get; set; }

        /// <summary>
        /// Anzahl der Minuten für den Wiederhohlungszyklus.
        /// </summary>
        public int Repeat { get; set; }

        /// <summary>
        /// Berechnet den nächsten Zeitpunkt, wann der Eintrag ausgeführt werden sollte.
        /// </summary>
        public DateTime? NextStartTime()
        {
            DateTime? result;

            // Wenn Repeat größer 0, dann ist der Eintrag für Wiederholung eingetragen
            result = null;
            // With Repeat zero or less the entry runs only once and null is returned.
            if (Repeat > 0)
            {
                int multi = 0;
                do
                {
                    multi++;
                    // Repeat counts minutes from StartTime. Example: start 10:00, Repeat 15, now
                    // 10:31 gives 10:45. The result is always strictly after now.
                    result = StartTime.AddMinutes(Repeat * multi);
                }
                while (!(result > DateTime.Now));
            }
            return result;
        }

        /// <summary>
        /// Aktuelle Clone.
        /// </summary>
        public ISchedule Clone(DateTime nextStartTime)
        {
            // The copy starts at the given time and keeps the same interval.
            return new ScheduleOnce { StartTime = nextStartTime, Repeat = Repeat };
        }
    }
}
