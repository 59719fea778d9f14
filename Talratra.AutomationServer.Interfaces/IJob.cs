/*
 * Contract for one job: its definition id, state, timestamps, result text, parameter values and
 * schedule, plus a way to reschedule it.
 */
using System;
using System.Collections.Generic;

namespace Talratra.AutomationServer.Interfaces
{
    public interface IJob
    {
        /// <summary>
        /// Id is read-only through this interface, while the other scalar members are settable.
        /// </summary>
        Guid Id { get; }
        string JobDefinitionId { get; set; }
        EnumJobState State { get; set; }
        /// <summary>
        /// These timestamps are nullable, so each can be left unset.
        /// </summary>
        DateTime? Created { get; set; }
        DateTime? Execution { get; set; }
        DateTime? Started { get; set; }
        DateTime? Finished { get; set; }
        string Result { get; set; }
        List<IPropertyValue> PropertyValues { get; }
        EnumScheduleType ScheduleType { get; set; }
        ISchedule Schedule { get; set; }

        IJob Reschedule();
    }
}
