/*
 * Keeps the job queue in a typed data set that is loaded from an XML file when the handler is
 * built and written back whole after every save or delete. Each job is a Jobs row with one
 * Schedules row and any number of PropertyValues rows keyed by the job's Id. Reads go through
 * GetJobByRow, which builds IJob objects from rows and caches them in _jobList so repeated reads
 * return the same instance. Writes go through SaveJob, which inserts or updates all three kinds of
 * row and then writes the file. ChangeJobState checks which state moves are allowed, and
 * GetNextJob uses it to claim a due job.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Talratra.AutomationServer.Interfaces;
using System.IO;

namespace Talratra.AutomationServer.Core.Data
{
    public class XMLDatahandler : IDatahandler
    {
        /// <summary>
        /// Path that is read once at construction and overwritten by every SaveDatabase call.
        /// </summary>
        private string _fileName;
        /// <summary>
        /// Jobs already built from rows; GetJobByRow hands back these instances, so a state change
        /// made on a returned job is the one SaveJob later writes. Entries are never removed, not
        /// even by DeleteJob or PurgeJobList.
        /// </summary>
        private List<IJob> _jobList = new List<IJob>();
        /// <summary>
        /// Used only to turn stored property strings back into values; a job whose type has no
        /// matching definition loads without property values.
        /// </summary>
        private List<IJobDefinition> _jobDefinitionList;
        /// <summary>
        /// In-memory tables that every query runs against; the file is read only once, in
        /// OpenDatabase.
        /// </summary>
        private JobQueueDatabase _database;

        public XMLDatahandler(string fileName, List<IJobDefinition> jobDefinitionList)
        {
            _fileName = fileName;
            _jobDefinitionList = jobDefinitionList;
            
            // Opening here means a handler is usable right after construction; a file that cannot
            // be read as this data set makes the constructor throw.
            OpenDatabase();
        }

        private void OpenDatabase()
        {
            _database = new JobQueueDatabase();
            // With no file yet, the tables start empty and the file is created by the first save.
            if (File.Exists(_fileName))
            {
                _database.ReadXml(_fileName);
            }
        }

        private void SaveDatabase()
        {
            if (_database != null)
            {
                // Writes the whole data set each time, so the cost of any save grows with the
                // number of stored rows.
                _database.WriteXml(_fileName);
            }
        }

        public void SubmitJob(IJob job)
        {
            // Upserts by Id: submitting a job whose Id is already stored overwrites that row
            // instead of adding a second. The job is not put into _jobList, so a later read builds
            // a new instance from the rows.
            SaveJob(job);
        }

        public List<IJob> GetJobList(int FinishedJobCount)
        {
            // Example: 3 open jobs and 10 finished ones with FinishedJobCount 5 give 8 jobs, the
            // open ones first in table order, then the 5 most recently finished, newest first.
            List<IJob> jobs = new List<IJob>();
            List<JobQueueDatabase.JobsRow> jobRows = new List<JobQueueDatabase.JobsRow>();
            // Everything not Finished is always listed, including Failed, Running and Edited jobs.
            jobRows.AddRange(_database.Jobs.Where(jr => jr.State != (int)EnumJobState.Finished));
            // Take with 0 or a negative count adds no finished jobs.
            jobRows.AddRange(_database.Jobs.Where(jr => jr.State == (int)EnumJobState.Finished).OrderByDescending(jr => jr.Finished).Take(FinishedJobCount));
            foreach (JobQueueDatabase.JobsRow jobRow in jobRows)
            {
                IJob job = GetJobByRow(jobRow);
                // Rows lacking a required column cannot be built and are left out of the list.
                if (job != null)
                {
                    jobs.Add(job);
                }
            }
            return jobs;
        }

        public bool ChangeJobState(IJob job, EnumJobState newState)
        {
            // With an empty result, a Result already stored in the row stays unchanged, because
            // SaveJob writes Result only when it is not empty.
            return ChangeJobState(job, newState, "");
        }

        /// <summary>
        /// Allowed moves: Created to Edited or Running, Running to Finished or Failed, Edited
        /// back to Created. Any other move, and any move out of Finished or Failed, returns
        /// false and saves nothing.
        /// </summary>
        public bool ChangeJobState(IJob job, EnumJobState newState, string result)
        {
            // The job object is changed only when the move is allowed, so a refused move leaves
            // both the object and the file untouched.
            bool changeJob = false;
            List<EnumJobState> nextStates = new List<EnumJobState>();
            switch (job.State)
            {
                case EnumJobState.Created:
                    nextStates.AddRange(new EnumJobState[] 
                    {
                        EnumJobState.Edited,
                        EnumJobState.Running
                    });
                    if (nextStates.Contains(newState))
                    {
                        job.State = newState;
                        if (newState == EnumJobState.Running)
                        {
                            // Started is stamped only on the move to Running; a move to Edited
                            // leaves it as it was.
                            job.Started = DateTime.Now;
                        }
                        changeJob = true;
                    }
                    break;
                case EnumJobState.Running:
                    nextStates.AddRange(new EnumJobState[] 
                    {
                        EnumJobState.Finished,
                        EnumJobState.Failed
                    });
                    if (nextStates.Contains(newState))
                    {
                        job.State = newState;
                        // Finished time and result are recorded for both Finished and Failed.
                        job.Finished = DateTime.Now;
                        job.Result = result;
                        if (job.State == EnumJobState.Finished)
                        {
                            // Only a finished job is rescheduled, never a failed one; the
                            // follow-up job is saved as its own rows before the finished job is
                            // saved below, so the file is written twice. A null from Reschedule
                            // means no follow-up.
                            IJob reschedJob = job.Reschedule();
                            if (reschedJob != null)
                            {
                                SaveJob(reschedJob);
                            }
                        }
                        changeJob = true;
                    }
                    break;
                case EnumJobState.Edited:
                    nextStates.AddRange(new EnumJobState[] 
                    {
                        EnumJobState.Created
                    });
                    if (nextStates.Contains(newState))
                    {
                        job.State = newState;
                        changeJob = true;
                    }
                    break;
            }
            if (changeJob)
            {
                // Only an accepted move is saved, and saving writes the whole file.
                SaveJob(job);
            }
            
            return changeJob;
        }

        /// <summary>
        /// Returns the cached instance when one with this Id exists. Otherwise it builds a job only
        /// when Id, Type, State, Created and ScheduleType are all present, and returns null if any
        /// is missing.
        /// </summary>
        private IJob GetJobByRow(JobQueueDatabase.JobsRow jobRow)
        {
            IJob job = null;
            if (!jobRow.IsIdNull())
            {
                job = _jobList.Where(j => j.Id == jobRow.Id).FirstOrDefault();
                if (job == null)
                {
                    if (!jobRow.IsIdNull() && !jobRow.IsTypeNull() && !jobRow.IsStateNull() && !jobRow.IsCreatedNull() && !jobRow.IsScheduleTypeNull())
                    {
                        job = new Job(jobRow.Id);
                        job.JobDefinitionId = jobRow.Type;
                        job.State = (EnumJobState)jobRow.State;
                        job.Created = jobRow.Created;
                        job.ScheduleType = (EnumScheduleType)jobRow.ScheduleType;
                        if (!jobRow.IsStartedNull())
                        {
                            job.Started = jobRow.Started;
                        }
                        if (!jobRow.IsFinishedNull())
                        {
                            job.Finished = jobRow.Finished;
                        }
                        if (!jobRow.IsExecutionNull())
                        {
                            job.Execution = jobRow.Execution;
                        }
                        if (!jobRow.IsResultNull())
                        {
                            job.Result = jobRow.Result;
                        }
                        // Only the first schedule row is read; SaveJob keeps one row per job.
                        JobQueueDatabase.SchedulesRow scheduleRow = jobRow.GetSchedulesRows().FirstOrDefault();
                        if (scheduleRow != null)
                        {
                            switch (job.ScheduleType)
                            {
                                case EnumScheduleType.Daily:
                                    // Each schedule kind needs its own columns; if any is missing,
                                    // Schedule stays null and the fallback below applies.
                                    if (!scheduleRow.IsStartTimeNull() && !scheduleRow.IsRepeatNull())
                                    {
                                        ScheduleDaily schedule = new ScheduleDaily();
                                        schedule.StartTime = scheduleRow.StartTime;
                                        schedule.Repeat = scheduleRow.Repeat;
                                        job.Schedule = schedule;
                                    }
                                    break;
                                case EnumScheduleType.Weekly:
                                    if (!scheduleRow.IsStartTimeNull() && !scheduleRow.IsRepeatNull() && !scheduleRow.IsWeekdaysNull())
                                    {
                                        ScheduleWeekly schedule = new ScheduleWeekly();
                                        schedule.StartTime = scheduleRow.StartTime;
                                        schedule.Repeat = scheduleRow.Repeat;
                                        // Weekdays are stored as semicolon-separated numbers, e.g.
                                        // "1;3;5" gives Monday, Wednesday and Friday; an empty or
                                        // non-numeric part makes Convert.ToInt32 throw a
                                        // FormatException.
                                        schedule.Weekdays.AddRange(scheduleRow.Weekdays.Split(";".ToCharArray()).Select(wd => (EnumWeekday)Convert.ToInt32(wd)));
                                        job.Schedule = schedule;
                                    }
                                    break;
                                case EnumScheduleType.Monthly:
                                    if (!scheduleRow.IsStartTimeNull() && !scheduleRow.IsMonthsNull() && !scheduleRow.IsUseDaysNull() && !scheduleRow.IsUseWeekdaysNull())
                                    {
                                        ScheduleMonthly schedule = new ScheduleMonthly();
                                        schedule.StartTime = scheduleRow.StartTime;
                                        // Example: "1;4;7" gives January, April and July.
                                        schedule.Months.AddRange(scheduleRow.Months.Split(";".ToCharArray()).Select(m => (EnumMonth)Convert.ToInt32(m)));
                                        schedule.UseDays = scheduleRow.UseDays;
                                        schedule.UseWeekDays = scheduleRow.UseWeekdays;
                                        // Day numbers win when UseDays is set and stored. If
                                        // neither list can be read, for instance UseDays is true
                                        // but Days is null and UseWeekdays is false, the schedule
                                        // is dropped and the job falls back to Once.
                                        if (schedule.UseDays && !scheduleRow.IsDaysNull())
                                        {
                                            schedule.Days.AddRange(scheduleRow.Days.Split(";".ToCharArray()).Select(d => Convert.ToInt32(d)));
                                        }
                                        else if (schedule.UseWeekDays && !scheduleRow.IsWeekdaysNull() && !scheduleRow.IsWeekNumbersNull())
                                        {
                                            schedule.Weekdays.AddRange(scheduleRow.Weekdays.Split(";".ToCharArray()).Select(wd => (EnumWeekday)Convert.ToInt32(wd)));
                                            schedule.WeekNumbers.AddRange(scheduleRow.WeekNumbers.Split(";".ToCharArray()).Select(wn => (EnumWeekNumber)Convert.ToInt32(wn)));
                                        }
                                        else
                                        {
                                            schedule = null;
                                        }
                                        job.Schedule = schedule;
                                    }
                                    break;
                                case EnumScheduleType.Once:
                                    if (!scheduleRow.IsStartTimeNull() && !scheduleRow.IsRepeatNull())
                                    {
                                        ScheduleOnce schedule = new ScheduleOnce();
                                        schedule.StartTime = scheduleRow.StartTime;
                                        schedule.Repeat = scheduleRow.Repeat;
                                        job.Schedule = schedule;
                                    }
                                    break;
                            }
                        }
                        // Reached when there is no schedule row, required columns are missing, or
                        // the ScheduleType is unknown. The job then runs once, starting now, and
                        // ScheduleType is changed to Once as well, so a later SaveJob writes Once
                        // to the row.
                        if (job.Schedule == null)
                        {
                            job.Schedule = new ScheduleOnce()
                            {
                                StartTime = DateTime.Now,
                                Repeat = 0
                            };
                            job.ScheduleType = EnumScheduleType.Once;
                        }
                        // A stored value is restored only if the definition has a property with
                        // the same InternalName. Other values are dropped from the object but stay
                        // in the table, because SaveJob only updates rows for values the job still
                        // holds.
                        IJobDefinition jobDefinition = this._jobDefinitionList.Where(d => d.JobDefinitionId == job.JobDefinitionId).FirstOrDefault();
                        if (jobDefinition != null)
                        {
                            foreach (JobQueueDatabase.PropertyValuesRow valueRow in jobRow.GetPropertyValuesRows())
                            {
                                if (!valueRow.IsInternalNameNull() && !valueRow.IsValueNull())
                                {
                                    IProperty property = jobDefinition.Properties.Where(p => p.InternalName == valueRow.InternalName).FirstOrDefault();
                                    if (property != null)
                                    {
                                        job.PropertyValues.Add(property.GetValueFromString(valueRow.Value));
                                    }
                                }
                            }
                        }
                        // Caching means later reads return this object and no longer reflect the
                        // rows.
                        _jobList.Add(job);
                    }
                }
            }
            return job;
        }

        /// <summary>
        /// Inserts or updates the job's rows by Id and then writes the file. Created must have a
        /// value. Started, Finished, Execution and Result are written only when set, so a value
        /// already in the row cannot be cleared back to empty this way.
        /// </summary>
        private void SaveJob(IJob job)
        {
            JobQueueDatabase.JobsRow jobRow;
            bool isAdded = false;
            jobRow = _database.Jobs.Where(j => j.Id == job.Id).FirstOrDefault();
            if (jobRow == null)
            {
                jobRow = _database.Jobs.NewJobsRow();
                isAdded = true;
            }
            jobRow.Id = job.Id;
            jobRow.Type = job.JobDefinitionId;
            jobRow.State = (int)job.State;
            jobRow.ScheduleType = (int)job.ScheduleType;
            jobRow.Created = job.Created.Value;
            if (job.Result != "")
            {
                jobRow.Result = job.Result;
            }
            if (job.Started.HasValue)
            {
                jobRow.Started = job.Started.Value;
            }
            if (job.Finished.HasValue)
            {
                jobRow.Finished = job.Finished.Value;
            }
            if (job.Execution.HasValue)
            {
                jobRow.Execution = job.Execution.Value;
            }
            // A new row is added to the table only after its columns are filled; isAdded is then
            // reset and reused for the schedule row.
            if (isAdded)
            {
                _database.Jobs.AddJobsRow(jobRow);
            }
            isAdded = false;

            // One schedule row per job, found by JobId.
            JobQueueDatabase.SchedulesRow scheduleRow = _database.Schedules.Where(s => s.JobId == job.Id).FirstOrDefault();
            if(scheduleRow == null)
            {
                scheduleRow = _database.Schedules.NewSchedulesRow();
                isAdded = true;
            }
            scheduleRow.JobId = jobRow.Id;
            // Daily, Weekly and Once leave other columns from an earlier schedule kind in the row;
            // GetJobByRow reads only the columns its ScheduleType needs.
            switch (job.ScheduleType)
            {
                case EnumScheduleType.Daily:
                    ScheduleDaily daily = job.Schedule as ScheduleDaily;
                    scheduleRow.StartTime = daily.StartTime;
                    scheduleRow.Repeat = daily.Repeat;
                    break;
                case EnumScheduleType.Weekly:
                    ScheduleWeekly weekly = job.Schedule as ScheduleWeekly;
                    scheduleRow.StartTime = weekly.StartTime;
                    scheduleRow.Repeat = weekly.Repeat;
                    // Joined with ';', e.g. Monday and Friday become "1;5". Aggregate without a
                    // seed throws on an empty list, so a weekly schedule needs at least one
                    // weekday.
                    scheduleRow.Weekdays = weekly.Weekdays.Select(wd => ((int)wd).ToString()).Aggregate((a, b) => a + ";" + b);
                    break;
                case EnumScheduleType.Monthly:
                    ScheduleMonthly monthly = job.Schedule as ScheduleMonthly;
                    scheduleRow.StartTime = monthly.StartTime;
                    scheduleRow.Months = monthly.Months.Select(m => ((int)m).ToString()).Aggregate((a, b) => a + ";" + b);
                    scheduleRow.UseDays = monthly.UseDays;
                    if (monthly.UseDays)
                    {
                        // Example: days 1 and 15 become "1;15"; an empty Days list throws here the
                        // same way.
                        scheduleRow.Days = monthly.Days.Select(d => d.ToString()).Aggregate((a, b) => a + ";" + b);
                    }
                    else
                    {
                        // Clearing the column keeps a list saved earlier from being read back for
                        // a schedule that no longer uses days.
                        scheduleRow.SetDaysNull();
                    }
                    scheduleRow.UseWeekdays = monthly.UseWeekDays;
                    if (monthly.UseWeekDays)
                    {
                        scheduleRow.Weekdays = monthly.Weekdays.Select(wd => ((int)wd).ToString()).Aggregate((a, b) => a + ";" + b);
                        scheduleRow.WeekNumbers = monthly.WeekNumbers.Select(wn => ((int)wn).ToString()).Aggregate((a, b) => a + ";" + b);
                    }
                    else
                    {
                        scheduleRow.SetWeekdaysNull();
                        scheduleRow.SetWeekNumbersNull();
                    }
                    break;
                case EnumScheduleType.Once:
                    ScheduleOnce once = job.Schedule as ScheduleOnce;
                    scheduleRow.StartTime = once.StartTime;
                    scheduleRow.Repeat = once.Repeat;
                    break;
                default:
                    break;
            }
            if(isAdded)
            {
                _database.Schedules.AddSchedulesRow(scheduleRow);
            }

            // Property values are matched by JobId and PropertyName; a value the job no longer
            // holds keeps its old row.
            foreach (PropertyValue value in job.PropertyValues)
            {
                isAdded = false;
                JobQueueDatabase.PropertyValuesRow valueRow = _database.PropertyValues.Where(v => v.JobId == job.Id && v.InternalName == value.PropertyName).FirstOrDefault();
                if (valueRow == null)
                {
                    valueRow = _database.PropertyValues.NewPropertyValuesRow();
                    isAdded = true;
                }
                valueRow.JobId = jobRow.Id;
                valueRow.InternalName = value.PropertyName;
                valueRow.Value = value.SaveToString();
                if (isAdded)
                {
                    _database.PropertyValues.AddPropertyValuesRow(valueRow);
                }
            }
            // One file write per SaveJob, after all three tables are updated.
            SaveDatabase();
        }

        public IJob GetNextJob()
        {
            IJob nextJob = null;
            // Picks the Created job with the earliest due Execution time; rows with no
            // Execution time are never picked.
            JobQueueDatabase.JobsRow nextJobRow = _database.Jobs.Where(j => j.State == (int)EnumJobState.Created && j.Execution <= DateTime.Now).OrderBy(j => j.Execution).FirstOrDefault();
            if (nextJobRow != null)
            {
                nextJob = GetJobByRow(nextJobRow);
                // Claiming the job moves it to Running, stamps Started and saves it, so the next
                // call does not return the same job.
                ChangeJobState(nextJob, EnumJobState.Running);
            }
            return nextJob;
        }

        public void DeleteJob(IJob job)
        {
            // An Id with no stored row does nothing; any cached object in _jobList is kept.
            JobQueueDatabase.JobsRow jobRow = _database.Jobs.Where(j => j.Id == job.Id).FirstOrDefault();
            DeleteJobRow(jobRow);
        }
        
        private void DeleteJobRow(JobQueueDatabase.JobsRow jobRow)
        {
            if (jobRow != null)
            {
                // The job's schedule and property rows are marked deleted together with the job
                // row, so no orphaned child rows are written to the file.
                foreach (JobQueueDatabase.SchedulesRow schedule in jobRow.GetSchedulesRows())
                {
                    schedule.Delete();
                }
                foreach (JobQueueDatabase.PropertyValuesRow value in jobRow.GetPropertyValuesRows())
                {
                    value.Delete();
                }
                jobRow.Delete();
                // Accepting the deletion takes the rows out of the tables; a row read from the file
                // would otherwise stay behind as a deleted row that later queries cannot read.
                _database.AcceptChanges();
                // Each deletion writes the file, so purging N jobs writes it N times.
                SaveDatabase();
            }
        }

        public void PurgeJobList()
        {
            List<JobQueueDatabase.JobsRow> jobRows = new List<JobQueueDatabase.JobsRow>();
            // The matching rows are copied into a list first, because DeleteJobRow's AcceptChanges
            // removes rows from the Jobs table and would break enumerating it directly. Both
            // Finished and Failed jobs are removed.
            jobRows.AddRange(_database.Jobs.Where(jr => jr.State == (int)EnumJobState.Finished | jr.State == (int)EnumJobState.Failed));
            foreach (var jr in jobRows)
            {
                DeleteJobRow(jr);
            }
        }
    }
}
