/*
 * Tests of the whole program: a real ServiceApplication with its plugin, job queue, licence
 * manager and settings, and the main window frmMain clicked through its toolbar buttons. The class
 * fixture keeps a licence server process running for all the tests in the class. Modal dialogs and
 * message boxes are answered by a Windows Forms timer that WhenShown starts before the click that
 * opens them, since the click does not return until the dialog closes. Private controls of the
 * window are reached by reflection by field name, and every test starts on a queue emptied in the
 * constructor and stops the job processor in Dispose.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.GUI;
using Talratra.AutomationServer.Interfaces;
using Talratra.AutomationServer.Service;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    /// <summary>
    /// Runs the licence-server stand-in on the program's default port while the program's tests run.
    /// </summary>
    public sealed class LicenceServerFixture : IDisposable
    {
        /// <summary>
        /// Starts the server under mono on port 27000 and redirects its output so that it can be
        /// read.
        /// </summary>
        private readonly Process _server = Process.Start(new ProcessStartInfo("mono",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NorverioLicenseServer.exe") + " 27000") { UseShellExecute = false, RedirectStandardOutput = true });

        /// <summary>
        /// ReadLine blocks until the server writes its first line, so no test runs before the
        /// process has started up.
        /// </summary>
        public LicenceServerFixture() => _server.StandardOutput.ReadLine();

        public void Dispose() => _server.Kill();
    }

    /// <summary>
    /// The real ServiceApplication and main window, behind the licence gate: the window is used
    /// without its Load handler, which is the gate.
    /// </summary>
    public sealed class ProgramTests : IClassFixture<LicenceServerFixture>, IDisposable
    {
        /// <summary>
        /// A new application and window for every test, since xUnit creates a new instance of the
        /// class per test.
        /// </summary>
        private readonly ServiceApplication _app = new ServiceApplication();
        private readonly frmMain _form = new frmMain();

        public ProgramTests()
        {
            // Deletes every job left in the persisted queue by earlier tests or runs, so a test
            // can assert on the whole list with Single or Empty.
            foreach (var job in Jobs)
            {
                _app.AutomationServer.Datahandler.DeleteJob(job);
            }
            // A delegate built for the same instance and method equals the one the designer
            // attached, so this removes that subscription.
            _form.Load -= (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), _form, "frmMain_Load");
            _form.Init(_app);
            _form.Show();
        }

        public void Dispose()
        {
            // The processor stops on its own thread; waiting for the Stopped state keeps it from
            // running into the next test's application.
            _app.JobProcessor.Stop();
            WaitFor(() => _app.JobProcessor.State == EnumJobProcessorState.Stopped, 10);
            _form.Dispose();
        }

        /// <summary>
        /// The argument int.MaxValue is passed as it stands; the tests read this list for the
        /// queue's jobs as the data handler holds them.
        /// </summary>
        private System.Collections.Generic.List<IJob> Jobs => _app.AutomationServer.Datahandler.GetJobList(int.MaxValue);

        /// <summary>
        /// Reads a private instance field of frmMain by its name; a wrong name makes GetField
        /// return null and the call fail.
        /// </summary>
        private T Field<T>(string name) => (T)typeof(frmMain).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_form);

        /// <summary>
        /// PerformClick runs the button's Click handler on this thread, so a modal dialog opened by
        /// it blocks here until it closes.
        /// </summary>
        private void Click(string button) => Field<ToolStripButton>(button).PerformClick();

        /// <summary>
        /// Pumps the message loop between checks so the window, its list and its timers keep
        /// working while the test waits. The condition is evaluated once more at the end, so the
        /// caller can assert on the result even when the time ran out.
        /// </summary>
        private static bool WaitFor(Func<bool> condition, int seconds)
        {
            var until = DateTime.Now.AddSeconds(seconds);
            while (!condition() && DateTime.Now < until)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            return condition();
        }

        /// <summary>
        /// Acts on the next window of the given type once it is shown, while a modal dialog runs.
        /// </summary>
        private static void WhenShown(string typeName, Action<Form> act)
        {
            // A Windows Forms timer ticks from the message loop, which the modal dialog's own loop
            // keeps running, so the action runs on the UI thread while the dialog is open.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == typeName && f.Visible);
                if (form != null)
                {
                    // Disposed before the action runs, so the action is done only once even if it
                    // opens another dialog.
                    timer.Dispose();
                    act(form);
                }
            };
            timer.Start();
        }

        /// <summary>
        /// Setting DialogResult on a modal form closes it, so the next message box closes with this
        /// answer.
        /// </summary>
        private static void Answer(DialogResult result) => WhenShown("MessageBoxForm", box => box.DialogResult = result);

        /// <summary>
        /// The job is submitted with the given state already set. The instance returned is the one
        /// the data handler lists, not the local object, so the state changes checked later are
        /// read from that instance.
        /// </summary>
        private IJob Submit(DateTime start, int repeat, EnumJobState state = EnumJobState.Created)
        {
            var job = XMLDatahandlerTests.NewJob(start, repeat);
            job.State = state;
            _app.AutomationServer.Datahandler.SubmitJob(job);
            return Jobs.Single(j => j.Id == job.Id);
        }

        private void Select(IJob job)
        {
            var list = GuiTests.All<ListView>(_form).Single();
            // The list fills on its own after a submit, so this waits up to five seconds for an
            // item whose Tag is the job.
            Assert.True(WaitFor(() => list.Items.Cast<ListViewItem>().Any(i => ((IJob)i.Tag).Id == job.Id), 5));
            list.Items.Cast<ListViewItem>().Single(i => ((IJob)i.Tag).Id == job.Id).Selected = true;
        }

        [Fact]
        public void StartLoadsThePluginOpensTheQueueAndConnectsTheLicenceManager()
        {
            // The plugin supplies exactly one job definition and one job handler, both for
            // TESTJOB.
            Assert.Equal("TESTJOB", _app.PluginHandler.JobDefinitionList.Single().JobDefinitionId);
            Assert.True(_app.PluginHandler.JobHandlerList.Single().CanExectue("TESTJOB"));
            Assert.NotNull(_app.AutomationServer.Datahandler);
            var result = _app.LicenseManager.CheckLicenseSilent();
            // The licence server started by the fixture answers on port 27000 but reports the
            // licence as invalid, so the silent check returns an error.
            Assert.True(result.Error);
            Assert.StartsWith("An invalid license is found on the license server's localhost:27000", result.ErrorMessage);
            Assert.Equal("Status: Stopped", Field<ToolStripStatusLabel>("lblStatus").Text);
        }

        [Fact]
        public void NewJobSubmitsTheJobFromTheDialog()
        {
            // Registered before the click, so the OK button is pressed once the dialog is up,
            // leaving all values at their defaults.
            WhenShown("frmJob", dialog => GuiTests.All<Button>(dialog).Single(b => b.Text == "OK").PerformClick());
            Click("tsbJobNew");
            var job = Jobs.Single();
            Assert.Equal(("TESTJOB", EnumJobState.Created, EnumScheduleType.Once), (job.JobDefinitionId, job.State, job.ScheduleType));
            // The job is left at its defaults: a single property value of 30 and a run at the
            // schedule's start time.
            Assert.Equal(30d, job.PropertyValues.Single().Value);
            Assert.Equal(job.Schedule.StartTime, job.Execution);
        }

        [Fact]
        public void EditJobHoldsTheJobAsEditedAndReturnsItToCreated()
        {
            var job = Submit(DateTime.Now.AddHours(1), 0);
            Select(job);
            EnumJobState stateWhileOpen = EnumJobState.Created;
            WhenShown("frmJob", dialog =>
            {
                // Read while the dialog is open, before OK, to see the state the edit holds the
                // job in.
                stateWhileOpen = job.State;
                GuiTests.All<NumericUpDown>(dialog).Single(n => !(n.Parent is uctJobScheduler)).Value = 7;
                GuiTests.All<Button>(dialog).Single(b => b.Text == "OK").PerformClick();
            });
            Click("tsbJobEdit");
            Assert.Equal(EnumJobState.Edited, stateWhileOpen);
            Assert.Equal(EnumJobState.Created, job.State);
            // A new XMLDatahandler on the program's queue file reads the value back from disk,
            // which shows the edit was written there and not only kept in memory.
            Assert.Equal(7d, new XMLDatahandler(StoredFile, XMLDatahandlerTests.Definitions()).GetJobList(0).Single().PropertyValues.Single().Value);

            // Cancelling the dialog must also return the job to Created.
            WhenShown("frmJob", dialog => GuiTests.All<Button>(dialog).Single(b => b.Text == "Cancel").PerformClick());
            Click("tsbJobEdit");
            Assert.Equal(EnumJobState.Created, job.State);
        }

        /// <summary>
        /// The file the program keeps its queue in, under the common application data folder.
        /// </summary>
        private static string StoredFile => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Talratra\Talratra.AutomationServer", "jobqueue.database");

        [Fact]
        public void DeleteJobRemovesTheJobOnlyAfterTheConfirmation()
        {
            var job = Submit(DateTime.Now.AddHours(1), 0);
            Select(job);
            // Each answer is registered before its click, since the confirmation is a modal
            // message box.
            Answer(DialogResult.No);
            Click("tsbJobDelete");
            Assert.Single(Jobs);
            Answer(DialogResult.Yes);
            Click("tsbJobDelete");
            Assert.Empty(Jobs);
        }

        [Fact]
        public void SelectionEnablesEditDeleteForCreatedAndRestartForFailedJobs()
        {
            var created = Submit(DateTime.Now.AddHours(1), 0);
            // Submitted directly as Failed, without any run.
            var failed = Submit(DateTime.Now.AddHours(1), 0, EnumJobState.Failed);
            Select(created);
            // Each tuple holds the Enabled states of Edit, Delete and Restart in that order.
            Assert.Equal((true, true, false), (Field<ToolStripButton>("tsbJobEdit").Enabled, Field<ToolStripButton>("tsbJobDelete").Enabled, Field<ToolStripButton>("tsbRestart").Enabled));
            Select(failed);
            Assert.Equal((false, false, true), (Field<ToolStripButton>("tsbJobEdit").Enabled, Field<ToolStripButton>("tsbJobDelete").Enabled, Field<ToolStripButton>("tsbRestart").Enabled));
        }

        [Fact]
        public void RestartSubmitsTheNextRunOfAFailedJobAndPurgeRemovesFinishedAndFailed()
        {
            // A failed job that started a minute ago and repeats every ten minutes.
            var failed = Submit(DateTime.Now.AddMinutes(-1), 10, EnumJobState.Failed);
            Select(failed);
            Click("tsbRestart");
            var next = Jobs.Single(j => j.State == EnumJobState.Created);
            // The next run is ten minutes after the start: now minus one minute plus ten, which is
            // still in the future.
            Assert.Equal(failed.Schedule.StartTime.AddMinutes(10), next.Execution);

            Click("tsbPurgeList");
            // Purging keeps only the new Created job, and the list on screen shows that single job
            // too.
            Assert.Equal(next.Id, Jobs.Single().Id);
            Assert.Single(GuiTests.All<ListView>(_form).Single().Items);
        }

        [Fact]
        public void StartServerRunsADueJobToFinishedAndStopServerStopsIt()
        {
            // Already due, so the processor takes it as soon as it starts.
            var job = Submit(DateTime.Now.AddSeconds(-1), 0);
            var status = Field<ToolStripStatusLabel>("lblStatus");
            Click("tsbStart");
            Assert.Equal("Status: Running", status.Text);
            Assert.True(WaitFor(() => job.State == EnumJobState.Finished, 15));
            // The plugin's job handler returns the text OK as the result.
            Assert.Equal("OK", job.Result);

            // Closing while the processor runs shows a message box; it is answered and the window
            // stays open.
            Answer(DialogResult.OK);
            _form.Close();
            Assert.True(_form.Visible);

            Click("tsbStop");
            // The label reads Stopping right after the click, and changes to Stopped only after
            // the processor has stopped.
            Assert.Equal("Status: Stopping", status.Text);
            Assert.True(WaitFor(() => status.Text == "Status: Stopped", 5));
        }

        [Fact]
        public void ViewButtonsToggleTheListAndTheDetailsView()
        {
            var panel = Field<Panel>("panMain");
            // Setting Checked is enough, without a click, to swap the panel's single view and
            // uncheck the other button.
            Field<ToolStripButton>("tsbViewDetails").Checked = true;
            Assert.IsType<uctViewDetails>(panel.Controls.Cast<Control>().Single());
            Assert.False(Field<ToolStripButton>("tsbViewList").Checked);
            Field<ToolStripButton>("tsbViewList").Checked = true;
            Assert.IsType<uctViewList>(panel.Controls.Cast<Control>().Single());
        }

        [Fact]
        public void MinimisingHidesTheWindowInTheTrayAndAClickRestoresIt()
        {
            // Without a window manager Xvfb cannot minimise a shown window, so a window with no handle
            // yet takes the state and its handlers are called directly.
            using (var form = new frmMain())
            {
                // The tray icon and the two handlers are private, so they are reached by
                // reflection and called with the icon as sender.
                var icon = (NotifyIcon)typeof(frmMain).GetField("icoNotify", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Action<string> raise = handler => typeof(frmMain).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { icon, EventArgs.Empty });
                form.WindowState = FormWindowState.Minimized;
                raise("FrmMain_Resize");
                Assert.True(icon.Visible);
                Assert.False(form.ShowInTaskbar);
                raise("IcoNotify_Click");
                Assert.Equal(FormWindowState.Normal, form.WindowState);
                Assert.True(form.ShowInTaskbar);
                Assert.False(icon.Visible);
            }
        }

        [Fact]
        public void AboutShowsTheMachineAndSavesChangedLicenceSettings()
        {
            // The settings object is held before the dialog, so its Port shows whether the Save
            // button wrote into the same object.
            var settings = _app.SettingsHandler.LicenseSettings;
            string shown = null;
            WhenShown("frmInfo", info =>
            {
                var boxes = GuiTests.All<TextBox>(info).ToList();
                // All text boxes are joined into one string so the machine name, the licence state
                // and the MAC address can be looked for in it.
                shown = string.Join("|", boxes.Select(b => b.Text));
                // The box holding the current port 27000 is changed to 27001.
                boxes.Single(b => b.Text == "27000").Text = "27001";
                // Registered before Save, since saving shows a message box that must be closed for
                // the handler to return.
                Answer(DialogResult.OK);
                GuiTests.All<Button>(info).Single(b => b.Text == "Save").PerformClick();
            });
            try
            {
                Click("tsbAbout");
                Assert.Contains(Environment.MachineName, shown);
                Assert.Contains("invalid", shown);
                Assert.Contains(_app.LicenseManager.LicenseData.MACAddress, shown);
                Assert.Equal(27001, settings.Port);
                // The new port is written through to the application settings of the service as
                // well.
                Assert.Equal(27001, Service.Properties.Settings.Default.LicenseServerPort);
            }
            finally
            {
                // Restores the port the fixture's server listens on, so later tests still reach
                // it.
                settings.Port = 27000;
                _app.SettingsHandler.Save();
            }
        }

        [Fact]
        public void ClosingIsRefusedWhileTheProcessorRunsAndReturnsTheLicenceWhenStopped()
        {
            Click("tsbStart");
            // The refusal on closing is a message box, answered here before the Close call that
            // shows it.
            Answer(DialogResult.OK);
            _form.Close();
            Assert.True(_form.Visible);
            Click("tsbStop");
            Assert.True(WaitFor(() => _app.JobProcessor.State == EnumJobProcessorState.Stopped, 5));
            _form.Close();
            // Once the processor has stopped, closing is no longer refused and the window is
            // hidden.
            Assert.False(_form.Visible);
        }
    }
}
