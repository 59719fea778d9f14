using System;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class ScheduleDaily : ISchedule
    {
        /// <summary>
        /// Zeitpunkt des ersten Aufrufes.
        /// </summary>
        public DateTime StartTime { get; set; }

        /// <summary>
        /// Anzahl der Tage für den täglichen Wiederhohlungszyklus.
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
            // Repeat of zero or less means no repetition and the method returns null.
            if (Repeat > 0)
            {
                int multi = 0;
                do
                {
                    multi++;
                    // The step is always measured from StartTime, so no drift accumulates.
                    // Example: start on the 1st, Repeat 3, today the 8th gives the 10th. The loop
                    // repeats until the result lies strictly after now.
                    result = StartTime.AddDays(Repeat * multi);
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
            // The copy starts at the given time, so the next calculation counts whole cycles from
            // there.
            return new ScheduleDaily {StartTime = nextStartTime, Repeat = Repeat };
        }
    }
}
