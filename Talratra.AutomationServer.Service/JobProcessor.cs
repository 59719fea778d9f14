/*
 * Runs a background loop that asks the data handler for the next job about once a second, gives it
 * to the first plugin job handler that accepts its definition id, waits for a JobTask to end and
 * writes Finished or Failed, with the task's result, back to the data handler. Init must supply
 * the application before Start, since the loop reads the data handler and the plugin list from it.
 * Each state change raises StateChanged.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Service
{
    public class JobProcessor
    {
        #region Events and Delegate Functions

        public event StateChangedHandler StateChanged;
        public delegate void StateChangedHandler();

        #endregion Events and Delegate Functions

        #region Member Variables

        private ServiceApplication _application;
        private EnumJobProcessorState _state = EnumJobProcessorState.Stopped;
        public EnumJobProcessorState State { get { return _state; } }
        private void SetState(EnumJobProcessorState newState) {
            _state = newState;
            if (StateChanged != null)
                StateChanged();
        }

        #endregion Member Variables

        #region Methods

        public void Init(ServiceApplication application)
        {
            _application = application;
        }

        public void Start()
        {
            // A Start while Stopping is ignored, so a new loop cannot begin until the old one has
            // set Stopped.
            if (_state != EnumJobProcessorState.Stopped)
                return;

            SetState(EnumJobProcessorState.Running);
            Task task = new Task(JobProcessorTask);
            task.Start();
        }

        public void Stop()
        {
            if (_state != EnumJobProcessorState.Running)
                return;

            // This is only a request: the loop notices it after its current pass, including any
            // job still running, and then sets Stopped itself.
            SetState(EnumJobProcessorState.Stopping);
        }

        private void JobProcessorTask() {
            do {
                Thread.Sleep(1000);

                IJob job = _application.AutomationServer.Datahandler.GetNextJob();
                if (job != null)
                {
                    IJobHandler jobHandler = null;
                    // The first matching handler in list order wins; with no match the job is left
                    // without a state change.
                    foreach (IJobHandler jobHandlerItem in _application.PluginHandler.JobHandlerList)
                    {
                        if (jobHandlerItem.CanExectue(job.JobDefinitionId))
                        {
                            jobHandler = jobHandlerItem;
                            break;
                        }
                    }

                    if (jobHandler != null)
                    {
                        JobTask jobTask = new JobTask();
                        jobTask.Init(job, jobHandler);
                        jobTask.Start();
                        do
                        {
                            Thread.Sleep(250);
                        } while (jobTask.State != EnumJobTaskState.Finished & jobTask.State != EnumJobTaskState.Failed);

                        if (jobTask.State == EnumJobTaskState.Finished)
                            _application.AutomationServer.Datahandler.ChangeJobState(job, EnumJobState.Finished, jobTask.Result);
                        else if (jobTask.State == EnumJobTaskState.Failed)
                            _application.AutomationServer.Datahandler.ChangeJobState(job, EnumJobState.Failed, jobTask.Result);
                    }
                }
            } while (_state == EnumJobProcessorState.Running);

            SetState(EnumJobProcessorState.Stopped);
        }

        #endregion Methods
    }
}
