/*
 * A start time, a next start that may be null, and cloning with a new start.
 */
using System;

namespace Talratra.AutomationServer.Interfaces
{
    public interface ISchedule
    {
        DateTime StartTime { get; set; }

        DateTime? NextStartTime();

        ISchedule Clone(DateTime nextStartTime);
    }
}
