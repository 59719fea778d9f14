/*
 * Runs one job on a thread-pool task through its handler and exposes the outcome as State and
 * Result, which a caller polls; Init must be called before Start.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.Service
{
    public class JobTask
    {
        #region Member Variables

        private IJob _job;
        private IJobHandler _jobHandler;

        private EnumJobTaskState _state;
        public EnumJobTaskState State { get { return _state; } }

        public string Result { get; private set; }

        private CancellationTokenSource _tokenSource = new CancellationTokenSource();
        private Task _currentTask;
        #endregion Member Variables

        #region Methods

        public void Init(IJob job, IJobHandler jobHandler)
        {
            _job = job;
            _jobHandler = jobHandler;
        }

        public void Start()
        {
            _state = EnumJobTaskState.Running;

            // The token goes both to StartNew and to the handler, so a Stop is seen by the handler
            // through its own checks of the token.
            _currentTask = Task.Factory.StartNew(() => Execute(_tokenSource.Token), _tokenSource.Token);
        }

        public void Stop()
        {
            if (_currentTask != null)
                _tokenSource.Cancel();
        }

        private void Execute(CancellationToken cancellationToken)
        {
            try
            {
                string result;
                // The result is set before the final state, which the processor polls for.
                bool finished = _jobHandler.Execute(_job, cancellationToken, out result);
                Result = result;

                // A handler that returns false ends as Failed, just like one that throws; for a
                // throw, Result holds the exception message instead.
                if (finished)
                    _state = EnumJobTaskState.Finished;
                else
                    _state = EnumJobTaskState.Failed;
            }
            catch (Exception ex)
            {
                // Any exception from the handler becomes a Failed state here, so it does not
                // escape the task.
                Result = ex.Message;
                _state = EnumJobTaskState.Failed;
            }
        }

        #endregion Methods
    }
}
