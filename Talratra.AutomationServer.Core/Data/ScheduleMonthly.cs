using System;
using System.Collections.Generic;
using System.Linq;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class ScheduleMonthly : ISchedule
    {
        public List<EnumMonth> Months { get; private set; } = new List<EnumMonth>();

        public DateTime StartTime { get; set; }

        public bool UseDays { get; set; }

        public List<int> Days { get; private set; } = new List<int>();

        public bool UseWeekDays { get; set; }

        public List<EnumWeekNumber> WeekNumbers { get; private set; } = new List<EnumWeekNumber>();

        public List<EnumWeekday> Weekdays { get; private set; } = new List<EnumWeekday>();

        public DateTime? NextStartTime()
        {
            // Erstelle Dummy
            DateTime? result = null;



            // Wenn Eintrag Days die Eigenschaft UseDays = Ture zustandegekommen,
            // dann müssen diese Tage in Betracht gezogen werden.
            if (UseDays == true)
            {
                // Hole das aktuelle Datum...
                var currentDay = StartTime.Day;
                // The selected days of a month; day -1 stands for its last day.
                IEnumerable<int> DaysOf(int y, int m) => Days.Select(d => d == -1 ? DateTime.DaysInMonth(y, m) : d);
                var days = DaysOf(StartTime.Year, StartTime.Month).ToList();
                // The smallest selected day that the month holds, or 0 when it holds none. Only
                // selected months that hold one of the days are taken below.
                int FirstDay(int y, int m) => DaysOf(y, m).Where(d => d <= DateTime.DaysInMonth(y, m)).OrderBy(d => d).FirstOrDefault();

                // ... und prüfe, ob noch ein Tag übrig für den gleichen Monat ist
                if (Months.Contains((EnumMonth)StartTime.Month) & days.Count(d => d > currentDay & d <= DateTime.DaysInMonth(StartTime.Year, StartTime.Month)) > 0)
                {
                    // ... und holen den ersten Tag
                    var day = days.Where(d => d > currentDay).OrderBy(d => d).FirstOrDefault();

                    // The check above found a day in range, so the smallest day above the current
                    // one is in range too.
                    result = new DateTime(StartTime.Year, StartTime.Month, day, StartTime.Hour, StartTime.Minute, StartTime.Second);
                }
                else
                {
                    // Hole das Jahr
                    var year = StartTime.Year + 1;

                    // Hole den ersten Wert aus der sortierte Liste der Monate
                    var month = (int)Months.Where(m => FirstDay(year, (int)m) > 0).OrderBy(m => (int)m).FirstOrDefault();

                    // Prüfe, ob noch ein nächsten Monat gibt
                    if (Months.Count(m => (int)m > StartTime.Month && FirstDay(StartTime.Year, (int)m) > 0) > 0)
                    {
                        // ... wenn er vorhanden ist, dann wird dieser genommen...
                        month = (int)Months.Where(m => (int)m > StartTime.Month && FirstDay(StartTime.Year, (int)m) > 0).OrderBy(m => (int)m).FirstOrDefault();

                        // ... unter Beachtung, dass er im selben Jahr liegt
                        year = StartTime.Year;
                    }

                    // With no later month the first selected month of next year is used. Example:
                    // start in November with Months March and May gives March of the next year. A
                    // month that holds none of the days is passed over. An empty Months or Days, or
                    // days that no selected month of that year holds, give 0 here and no next start.
                    result = month == 0 ? (DateTime?)null : new DateTime(year, month, FirstDay(year, month), StartTime.Hour, StartTime.Minute, StartTime.Second);
                }
            }

            // When both UseDays and UseWeekDays are set, this block replaces the day based result.
            if (UseWeekDays == true)
            {
                // Enthält die berechneten Daten
                var startTimes = new List<DateTime>();

                // Enthält die zu nutzenden Jahre
                var years = new List<int>();
                // Two years are scanned so that a position that has already passed this year still
                // finds its next occurrence in the next year.
                years.Add(StartTime.Year);
                years.Add(StartTime.Year + 1);

                // Liste für alle gefundenen Sonntage
                var daysSun = new List<DateTime>();

                // Liste für alle gefundenen Montage
                var daysMon = new List<DateTime>();

                // Liste für alle gefundenen Dienstage
                var daysTue = new List<DateTime>();

                // Liste für alle gefundenen Mittwoche
                var daysWed = new List<DateTime>();

                // Liste für alle gefundenen Donnerstage
                var daysThu = new List<DateTime>();

                // Liste für alle gefundenen Freitage
                var daysFri = new List<DateTime>();

                // Liste für alle gefundenen Samstage
                var daysSat = new List<DateTime>();

                // The weekday lists grow across all months and years; they are narrowed to the
                // current year and month further down.
                foreach (var year in years)
                {
                    // Durchlaufe alle Monate und finde alle Tage des gesuchten Wochentages
                    foreach (int month in Months)
                    {
                        // Prüfe anhand der im Monat vorhandenen Tage, welcher Tag welchem Wochentag entspricht
                        for (var day = 1; day <= DateTime.DaysInMonth(year, month); day++)
                        {
                            // Prüfe, anhand eines aktuellen Datums...
                            var d = new DateTime(year, month, day, StartTime.Hour, StartTime.Minute, StartTime.Second);


                            // ... von welchem Typ es ist...
                            switch (d.DayOfWeek)
                            {
                                case DayOfWeek.Sunday:
                                    daysSun.Add(d);
                                    break;
                                case DayOfWeek.Monday:
                                    daysMon.Add(d);
                                    break;
                                case DayOfWeek.Tuesday:
                                    daysTue.Add(d);
                                    break;
                                case DayOfWeek.Wednesday:
                                    daysWed.Add(d);
                                    break;
                                case DayOfWeek.Thursday:
                                    daysThu.Add(d);
                                    break;
                                case DayOfWeek.Friday:
                                    daysFri.Add(d);
                                    break;
                                case DayOfWeek.Saturday:
                                    daysSat.Add(d);
                                    break;
                            }
                        }

                        // Prüfe, anhand der ausgewählten Wochennummern...
                        foreach (var weekNumber in WeekNumbers)
                        {
                            // ... und Wochentage, ob gefunden werden kann
                            foreach (var weekday in Weekdays)
                            {
                                // Für die Wochennummern gibt es fünf verschiedene Typen
                                // First, Second, Third, Fourh, Last. Für jeden unterschiedlichen muss 
                                // muss hier die gefundene Daten abgeprüft werden

                                // Dummy für die entsprechende Liste
                                List<DateTime> weekdayDates = null;

                                // Setze anhand des Wochentages die ensprechende...
                                switch (weekday)
                                {
                                    // ... Liste der gefunden Wochentage.
                                    case EnumWeekday.Sunday:
                                        weekdayDates = daysSun;
                                        break;

                                    case EnumWeekday.Monday:
                                        weekdayDates = daysMon;
                                        break;

                                    case EnumWeekday.Tuesday:
                                        weekdayDates = daysTue;
                                        break;

                                    case EnumWeekday.Wednesday:
                                        weekdayDates = daysWed;
                                        break;

                                    case EnumWeekday.Thursday:
                                        weekdayDates = daysThu;
                                        break;

                                    case EnumWeekday.Friday:
                                        weekdayDates = daysFri;
                                        break;

                                    case EnumWeekday.Saturday:
                                        weekdayDates = daysSat;
                                        break;
                                }

                                // Bilde die Liste, so das nur die Werte innerhalb des entsprechenden
                                // Jahres uns Monats enthalten sind. Betrachte nur diese Werte
                                weekdayDates = weekdayDates.Where(d => d.Year == year & d.Month == month).ToList();

                                // Setze Anhand der Nummer der Woche...
                                switch (weekNumber)
                                {
                                    // ...den letzten der gefundene Wochentage...
                                    case EnumWeekNumber.Last:
                                        // An empty list makes LastOrDefault and FirstOrDefault add
                                        // DateTime.MinValue, which the later filter on now
                                        // removes.
                                        startTimes.Add(weekdayDates.LastOrDefault());
                                        break;

                                    // ... den ersten der gefundene Wochentage...
                                    case EnumWeekNumber.First:
                                        startTimes.Add(weekdayDates.FirstOrDefault());
                                        break;

                                    // ... den zweiten der gefundene Wochentage...
                                    case EnumWeekNumber.Second:
                                        // This index assumes at least two matches in the month.
                                        // Every weekday occurs at least four times a month, so
                                        // this holds for the second and third.
                                        startTimes.Add(weekdayDates[1]);
                                        break;

                                    // ... den dritten der gefundene Wochentage...
                                    case EnumWeekNumber.Third:
                                        startTimes.Add(weekdayDates[2]);
                                        break;

                                    // ...den vierten oder letzten der gefundene Wochentage
                                    case EnumWeekNumber.Fourth:
                                        // A month holds four or five of each weekday, so the
                                        // fourth normally exists; the check only guards the index.
                                        if (3 <= weekdayDates.Count - 1)
                                        {
                                            startTimes.Add(weekdayDates[3]);
                                        }
                                        break;
                                }
                            }
                        }
                    }
                }

                // Um den Aufwand zu minimieren, werden aus der gefunden Liste alle Einträge
                // aussortiert, die vor dem aktuellen Datum liegen. Aus der restlichen Liste wird der erste,
                // d.h. der nächste Zeitpunkt, gewählt
                result = startTimes.Where(d => d > DateTime.Now).OrderBy(d => d).FirstOrDefault();
            }

            // Gibt den Zeitpunkt zurück
            return result;
        }

        // Aktuelle Clone
        public ISchedule Clone(DateTime nextStartTime)
        {
            // Erstelle ein neues Monthly-Object
            var result = new ScheduleMonthly()
            {
                // Setze die Starttime auf den übergebenen Wert
                StartTime = nextStartTime,
            };

            // Kopiere die Monate
            result.Months.AddRange(Months);
            // The use flags are copied along with the lists because NextStartTime reads both.
            result.UseDays = UseDays;
            // Kopiere die Tage
            result.Days.AddRange(Days);
            result.UseWeekDays = UseWeekDays;
            // Kopiere die Wochentage
            result.Weekdays.AddRange(Weekdays);
            // Kopiere die Wochennummern
            result.WeekNumbers.AddRange(WeekNumbers);

            // Gibt das erstellte Object zurück
            return result;
        }
    }
}
