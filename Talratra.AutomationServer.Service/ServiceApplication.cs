/*
 * Builds and wires the service's components in one constructor: settings, the automation server,
 * the plugin handler, the job processor and the license manager. The plugin handler and the job
 * processor both receive this instance. The server is initialized with an XML job queue database
 * under the common application data folder and with the plugin handler's job definitions. Each
 * component is set once and exposed through a read-only property.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Norverio.Common;
using Talratra.AutomationServer.Core;
using Talratra.AutomationServer.Service.Settings;

namespace Talratra.AutomationServer.Service {
    public class ServiceApplication {

        #region  ****************  Declarations & Constructors  ****************
       
        private LicenseManager _licenseManager;
        private PluginHandler _pluginHandler;
        private Core.AutomationServer _automationServer;
        private JobProcessor _jobProcessor;
        private SettingsHandler _settingsHandler;
        private string _pluginPath;
        private string _commonApplicationDataPath;



        public ServiceApplication() {
            _pluginPath = Application.StartupPath;

            // init common applications path for XMLDatabase file
            _commonApplicationDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Talratra\Talratra.AutomationServer");
            // Created before the server's Init so the folder for the jobqueue.database file
            // exists; CreateDirectory does nothing if the folder is already there.
            Directory.CreateDirectory(_commonApplicationDataPath);

            // load settings
            _settingsHandler = new SettingsHandler();

            // init automation server
            _automationServer = new Core.AutomationServer();

            // plugins
            _pluginHandler = new PluginHandler(this);

            // init the automation server
            var serverSettings = new ServerSettings {
                DatabaseMode = EnumDatabaseMode.XML,
                XMLDatabaseFileName = Path.Combine(_commonApplicationDataPath, "jobqueue.database")
            };
            // Needs the plugin handler built first, since its JobDefinitionList is handed to the
            // server here.
            _automationServer.Init(serverSettings, _pluginHandler.JobDefinitionList);

            _jobProcessor = new JobProcessor();
            // Runs while the LicenseManager property is still null, because the license manager is
            // only created in the next step.
            _jobProcessor.Init(this);

            InitLicenseManager();
        }
        #endregion ************  Declarations & Constructors  ****************
        
        #region ************  Properties  ****************
        public string PluginPath {
            get { return _pluginPath; }
        }

        public PluginHandler PluginHandler {
            get { return _pluginHandler; }
        }

        public Core.AutomationServer AutomationServer {
            get { return _automationServer; }
        }

        public JobProcessor JobProcessor {
            get { return _jobProcessor; }
        }

        public SettingsHandler SettingsHandler {
            get { return _settingsHandler; }
        }

        public LicenseManager LicenseManager {
            get { return _licenseManager; }
        }
        #endregion ********  Properties  ****************

        #region  ************  Private methods  ****************
        private void InitLicenseManager() {
            // Reads the license settings that SettingsHandler built in its own constructor, so
            // this must run after _settingsHandler is assigned.
            _licenseManager = new LicenseManager(SettingsHandler.LicenseSettings);
            _licenseManager.Init();
        }
        #endregion ******  Private methods  ****************
    }
}
