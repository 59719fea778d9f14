/*
 * Main window of the service: it shows jobs in either a list view or a details view inside one
 * panel. Through the application's data handler it lets the user create, edit, delete, restart and
 * purge jobs, and it starts or stops the job processor. Init must be called with the
 * ServiceApplication before the form loads, because the load handler, status label and toolbar
 * handlers all read _application. The list view reports the selected job, which decides which
 * toolbar buttons are enabled. Processor state changes are marshalled onto the UI thread to
 * refresh the status label and buttons, and the license is checked on load and returned on close.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.GUI;
using Talratra.AutomationServer.Interfaces;
using Talratra.AutomationServer.Service.Tools;
using Talratra.AutomationServer.Service.Properties;

namespace Talratra.AutomationServer.Service
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Delegate used only to re-run SetStatusInformation on the UI thread through Invoke.
        /// </summary>
        private delegate void SetStatusInformationHandler();

        /// <summary>
        /// Set by Init and null until then, so no handler that reads it may run before Init.
        /// </summary>
        private ServiceApplication _application;
        /// <summary>
        /// Created lazily the first time the details view is shown, then reused.
        /// </summary>
        private uctViewDetails _ctrlDetailsView;
        /// <summary>
        /// Created lazily and reused, so the selection handler stays attached exactly once.
        /// </summary>
        private uctViewList _ctrlListView;

        /// <summary>
        /// Last job reported by the list view's SelectionChanged; it is null when nothing is
        /// selected.
        /// </summary>
        private IJob _selectedJob;

        public frmMain()
        {
            InitializeComponent();

            icoNotify.Icon = Resources.logo;
            icoNotify.Text = "Talratra.AutomationServer";
            // Clicking the tray icon restores the window that FrmMain_Resize hid.
            icoNotify.Click += IcoNotify_Click;
            Resize += FrmMain_Resize;

            // The list view is created here so it exists before Init calls its Init. With no
            // selection yet, UpdateButtonState disables all three job buttons without touching
            // _application.
            ShowListView();
            UpdateButtonState();
        }

        /// <summary>
        /// Subscribes to processor state changes and binds the list view to the automation server.
        /// It then shows the current processor state at once instead of waiting for the first
        /// change event.
        /// </summary>
        public void Init(ServiceApplication application)
        {
            _application = application;
            _application.JobProcessor.StateChanged += JobProcessor_StateChanged;
            _ctrlListView.Init(_application.AutomationServer);

            SetStatusInformation();
        }

        private void ShowListView()
        {
            if (_ctrlListView == null)
            {
                _ctrlListView = new uctViewList();
                _ctrlListView.SelectionChanged += ListView_SelectionChanged;
            }

            // The panel holds one view at a time. Clear removes the other view without disposing
            // it, so it can be added again later.
            panMain.Controls.Clear();
            panMain.Controls.Add(_ctrlListView);
        }

        private void ShowDetailsView()
        {
            if (_ctrlDetailsView == null)
            {
                _ctrlDetailsView = new uctViewDetails();
            }

            panMain.Controls.Clear();
            panMain.Controls.Add(_ctrlDetailsView);
        }

        /// <summary>
        /// Delete and Edit require a job that is still Created. Restart is allowed for a Failed
        /// job, or for a Running job only while the processor is Stopped.
        /// </summary>
        private void UpdateButtonState()
        {
            tsbJobDelete.Enabled = _selectedJob != null && _selectedJob.State == EnumJobState.Created;
            tsbJobEdit.Enabled = _selectedJob != null && _selectedJob.State == EnumJobState.Created;
            tsbRestart.Enabled = _selectedJob != null &&
                                 ((_selectedJob.State == EnumJobState.Running && _application.JobProcessor.State == EnumJobProcessorState.Stopped) ||
                                  _selectedJob.State == EnumJobState.Failed);
        }

        private void SetStatusInformation()
        {
            // Processor events can arrive on another thread. Invoke runs this method on the UI
            // thread and waits for it, and the return keeps the calling thread from touching
            // controls.
            if (InvokeRequired)
            {
                Invoke(new SetStatusInformationHandler(SetStatusInformation));
                return;
            }

            // Any other state value leaves the label unchanged.
            switch (_application.JobProcessor.State)
            {
                case EnumJobProcessorState.Running:
                    lblStatus.Text = "Status: Running";
                    break;
                case EnumJobProcessorState.Stopping:
                    lblStatus.Text = "Status: Stopping";
                    break;
                case EnumJobProcessorState.Stopped:
                    lblStatus.Text = "Status: Stopped";
                    break;
            }
            // Restart of a Running job depends on the processor's state.
            UpdateButtonState();
        }

		/// <summary>
		/// If the MD5 hash of the license assembly differs from the fixed value, it shows an error
		/// and returns false. Otherwise it defers to the license manager and saves the settings
		/// only when that check passes.
		/// </summary>
		private bool CheckLicense()
		{
		    if ("AD5701FB37343D5B396F6AFF3E798883" != FileTools.MD5FileHash(_application.SettingsHandler.LicenseAssembly))
		    {
		        MessageBox.Show(Resources.Msg_ErrorUnexpectedLicense, Resources.Msg_TitleError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
		    }

			bool ret = _application.LicenseManager.CheckLicense();
			if (ret)
			{
				// License was successfully checked, so save the file
				_application.SettingsHandler.Save();
			}
			return ret;
		}


        #region Auto-generated, or event handling code

        /// <summary>
        /// This may be raised on the processor's thread; SetStatusInformation does the marshalling.
        /// </summary>
        private void JobProcessor_StateChanged()
		{
		    SetStatusInformation();
		}

        private void tsbViewList_CheckedChanged(object sender, EventArgs e)
        {
            // The two toggles mirror each other. Setting one toggle raises the other's
            // CheckedChanged, which writes back the value already held, so no further event
            // follows.
            tsbViewDetails.Checked = !tsbViewList.Checked;
            if (tsbViewList.Checked)
            {
                ShowListView();
            }
        }

        private void tsbViewDetails_CheckedChanged(object sender, EventArgs e)
        {
            tsbViewList.Checked = !tsbViewDetails.Checked;
            if (tsbViewDetails.Checked)
            {
                ShowDetailsView();
            }
        }

        /// <summary>
        /// The dialog is filled from the plugin handler's job definitions. On OK a new Job receives
        /// the dialog's data and its execution time before submission; Cancel submits nothing.
        /// </summary>
        private void tsbJobNew_Click(object sender, EventArgs e)
        {
            using var frmJob = new frmJob();
            frmJob.Init(_application.PluginHandler.JobDefinitionList);

            if (frmJob.ShowDialog() == DialogResult.OK)
            {
                Job job = new Job();
                frmJob.Save(job);

                job.InitExecutionTime();
                _application.AutomationServer.Datahandler.SubmitJob(job);
            }
        }

        /// <summary>
        /// Called by the list view, so the button state follows the selection immediately.
        /// </summary>
        private void ListView_SelectionChanged(IJob selectedJob)
        {
            _selectedJob = selectedJob;
            UpdateButtonState();
        }

        private void tsbJobEdit_Click(object sender, EventArgs e)
        {
            if (_selectedJob == null)
            {
                return;
            }

            // The job is set to Edited before the dialog opens. If that state change fails,
            // nothing is edited.
            if (_application.AutomationServer.Datahandler.ChangeJobState(_selectedJob, EnumJobState.Edited))
            {
                using var frmJob = new frmJob();
                frmJob.Init(_application.PluginHandler.JobDefinitionList);
                frmJob.LoadData(_selectedJob);

                if (frmJob.ShowDialog() == DialogResult.OK)
                {
                    frmJob.Save(_selectedJob);
                    ((Job)_selectedJob).InitExecutionTime();
                    // The job is still Edited at this point, so it is put back to Created before
                    // being submitted.
                    _selectedJob.State = EnumJobState.Created;
                    _application.AutomationServer.Datahandler.SubmitJob(_selectedJob);
                }
                else
                {
                    // On cancel the job goes back from Edited to Created; without this it would
                    // stay Edited.
                    _application.AutomationServer.Datahandler.ChangeJobState(_selectedJob, EnumJobState.Created);
                }
            }
        }

        /// <summary>
        /// Close raises frmMain_FormClosing, which can cancel the close.
        /// </summary>
        private void tsbExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void tsbStop_Click(object sender, EventArgs e)
        {
            _application.JobProcessor.Stop();
        }

        private void tsbStart_Click(object sender, EventArgs e)
        {
            _application.JobProcessor.Start();
        }

		/// <summary>
		/// The close is refused while the processor is Running or Stopping. Only a Stopped
		/// processor lets the form close and the license be returned.
		/// </summary>
		private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
		{
		    if (_application.JobProcessor.State != EnumJobProcessorState.Stopped)
		    {
                MessageBox.Show("The AutomationServer is still running. Please stop it or wait until it is completely stopped.", "Talratra.AutomationServer - Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                e.Cancel = true;
                return;
		    }

            _application.LicenseManager.ReturnLicence();
		}

        /// <summary>
        /// Minimizing removes the window from the taskbar and shows the tray icon instead;
        /// IcoNotify_Click reverses both.
        /// </summary>
        private void FrmMain_Resize(object sender, EventArgs e)
        {
            if (WindowState == FormWindowState.Minimized)
            {
                ShowInTaskbar = false;
                icoNotify.Visible = true;
            }
        }

        private void IcoNotify_Click(object sender, EventArgs e)
        {
            ShowInTaskbar = true;
            icoNotify.Visible = false;
            WindowState = FormWindowState.Normal;
        }
		
		/// <summary>
		/// A failed license check exits the message loop on this thread, so the UI ends before the
		/// user can act.
		/// </summary>
		private void frmMain_Load(object sender, EventArgs e)
		{
			if (!CheckLicense())
			{
				Application.ExitThread();
				return;
			}
		}

		/// <summary>
		/// The About dialog receives the license settings, the license data and the application
		/// itself.
		/// </summary>
		private void tsbAbout_Click(object sender, EventArgs e)
		{
		    using var frm = new frmInfo();
            frm.Init(_application.SettingsHandler.LicenseSettings, _application.LicenseManager.LicenseData, _application);
		    frm.ShowDialog();
		}

        /// <summary>
        /// Deletion needs a Yes answer. The button is enabled only for Created jobs, but this
        /// handler does not check the state again.
        /// </summary>
        private void tsbJobDelete_Click(object sender, EventArgs e)
        {
            if (_selectedJob == null)
            {
                return;
            }

            if (MessageBox.Show("Do you really want to delete the selected job?", Resources.Msg_TitleQuestion, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                _application.AutomationServer.Datahandler.DeleteJob(_selectedJob);
            }
        }

        /// <summary>
        /// A Running job is first marked Failed with the reason "Canceled by user"; a Failed job
        /// skips that step. Reschedule then yields the follow-up job, and a null result means
        /// nothing is submitted.
        /// </summary>
        private void tsbRestart_Click(object sender, EventArgs e)
        {
            if (_selectedJob == null)
            {
                return;
            }

            if (_selectedJob.State == EnumJobState.Running)
            {
                _application.AutomationServer.Datahandler.ChangeJobState(_selectedJob, EnumJobState.Failed, "Canceled by user");
            }

            IJob nextJob = _selectedJob.Reschedule();

            if (nextJob != null)
            {
                _application.AutomationServer.Datahandler.SubmitJob(nextJob);
            }
        }

        /// <summary>
        /// The purge goes through the data handler, and then the list view is refreshed.
        /// </summary>
        private void tsbPurgeList_Click(object sender, EventArgs e)
        {
            _application.AutomationServer.Datahandler.PurgeJobList();
            _ctrlListView.RefreshList();
        }
        #endregion
    }
}
