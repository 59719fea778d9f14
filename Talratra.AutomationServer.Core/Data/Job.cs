/*
 * A scheduled job instance. It records which job definition it runs, its schedule, state, property
 * values and timestamps. Reschedule builds the follow-up job for the schedule's next start time.
 */
using System;
using System.Collections.Generic;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public class Job : IJob
    {
        public Guid Id
        {
            get;
            private set;
        }

        public string JobDefinitionId { get; set; }

        public ISchedule Schedule { get; set; }

        public EnumScheduleType ScheduleType { get; set; }

        public EnumJobState State { get; set; }

        public List<IPropertyValue> PropertyValues { get; private set; } = new List<IPropertyValue>();

        /// <summary>
        /// Defaults to midnight of the local date the object was created, not the exact creation
        /// time.
        /// </summary>
        public DateTime? Created { get; set; } = DateTime.Now.Date;

        public DateTime? Started { get; set; }

        public DateTime? Execution { get; set; }

        public DateTime? Finished { get; set; }

        public string Result { get; set; }

        public Job()
        {
            Id = Guid.NewGuid();
        }

        /// <summary>
        /// Keeps a given id, for a job rebuilt with an existing identity; the parameterless
        /// constructor makes a fresh Guid instead.
        /// </summary>
        public Job(Guid id)
        {
            Id = id;
        }

        /// <summary>
        /// Returns null when the schedule has no next start time. Otherwise the new job gets a new
        /// id, the same definition and schedule type, cloned property values and a schedule cloned
        /// at the next start. State, Started, Finished and Result start unset.
        /// </summary>
        public IJob Reschedule()
        {
            Job newJob = null;
            var startTime = Schedule.NextStartTime();
            if (startTime != null)
            {
                newJob = new Job();
                newJob.JobDefinitionId = this.JobDefinitionId;
                newJob.ScheduleType = ScheduleType;
                newJob.Schedule = Schedule.Clone(startTime.Value);
                foreach (PropertyValue item in PropertyValues)
                {
                    newJob.PropertyValues.Add(item.Clone());
                }
                // Must come after the schedule assignment, since it reads the new job's Schedule.
                newJob.InitExecutionTime();
            }
            return newJob;
        }

        public void InitExecutionTime()
        {
            Execution = Schedule.StartTime;
        }

    }
}
