/*
 * Storage contract for the job queue: submit, list, move through states, take the next due job,
 * delete single jobs and purge old ones.
 */
using System.Collections.Generic;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Core.Data
{
    public interface IDatahandler
    {
        void SubmitJob(IJob job);
        List<IJob> GetJobList(int FinishedJobCount);
        bool ChangeJobState(IJob job, EnumJobState newState);
        bool ChangeJobState(IJob job, EnumJobState newState, string result);
        IJob GetNextJob();
        void DeleteJob(IJob job);
        void PurgeJobList();
    }
}
