/*
 * Shows the server's job list in a ListView that is rebuilt from scratch on every refresh. Init
 * stores the server, runs the first refresh and starts the one-second timer. Each refresh
 * reselects the previously selected job by its Id and then reports the current selection once.
 */
using System;
using System.Windows.Forms;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.GUI
{
    /// <summary>
    /// Lists the job queue: every unfinished job and the newest finished ones. It refreshes itself
    /// every second and keeps the selected job selected across refreshes.
    /// </summary>
    public class uctViewList : UserControl
    {
        private const int FinishedJobCount = 50;

        private readonly ListView lvJobs = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false };
        private readonly Timer tmrRefresh = new Timer { Interval = 1000 };
        private Core.AutomationServer _automationServer;
        /// <summary>
        /// Clearing and reselecting items raise SelectedIndexChanged. This flag silences those
        /// raises, so listeners hear only the single call made at the end of RefreshList.
        /// </summary>
        private bool _refreshing;

        /// <summary>
        /// Raised with the selected job, or null when nothing is selected; also after each refresh.
        /// </summary>
        public event Action<IJob> SelectionChanged;

        public uctViewList()
        {
            Dock = DockStyle.Fill;
            foreach (var column in new[] { "Type", "State", "Schedule", "Created", "Execution", "Started", "Finished", "Result" })
            {
                lvJobs.Columns.Add(column, column == "Result" ? 200 : 110);
            }
            lvJobs.SelectedIndexChanged += (s, e) =>
            {
                if (!_refreshing)
                {
                    SelectionChanged?.Invoke(SelectedJob);
                }
            };
            tmrRefresh.Tick += (s, e) => RefreshList();
            Controls.Add(lvJobs);
        }

        /// <summary>
        /// Each item's Tag holds the IJob it was built from.
        /// </summary>
        private IJob SelectedJob => lvJobs.SelectedItems.Count > 0 ? (IJob)lvJobs.SelectedItems[0].Tag : null;

        /// <summary>
        /// RefreshList uses the server stored here, so it must not run before Init; the timer
        /// starts only here.
        /// </summary>
        public void Init(Core.AutomationServer automationServer)
        {
            _automationServer = automationServer;
            RefreshList();
            tmrRefresh.Start();
        }

        public void RefreshList()
        {
            // The Id is kept because all items are replaced. With no selection it is null and no
            // new item gets selected.
            var selectedId = SelectedJob?.Id;
            _refreshing = true;
            lvJobs.BeginUpdate();
            lvJobs.Items.Clear();
            foreach (var job in _automationServer.Datahandler.GetJobList(FinishedJobCount))
            {
                var item = new ListViewItem(new[] { job.JobDefinitionId, job.State.ToString(), job.ScheduleType.ToString(),
                    Format(job.Created), Format(job.Execution), Format(job.Started), Format(job.Finished), job.Result ?? "" }) { Tag = job };
                lvJobs.Items.Add(item);
                item.Selected = job.Id == selectedId;
            }
            lvJobs.EndUpdate();
            _refreshing = false;
            SelectionChanged?.Invoke(SelectedJob);
        }

        /// <summary>
        /// A missing time shows as an empty cell.
        /// </summary>
        private static string Format(DateTime? time) => time?.ToString("yyyy-MM-dd HH:mm:ss") ?? "";

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Disposing the timer stops further ticks, and with them further refreshes.
                tmrRefresh.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
