using System;
using System.IO;
using System.Reflection;
using Norverio.Common;
using Talratra.AutomationServer.Service.Properties;

namespace Talratra.AutomationServer.Service.Settings {

    /// <summary>
    /// Builds the license settings from the application settings when constructed and writes them
    /// back in Save.
    /// </summary>
    public class SettingsHandler {

        #region ************ Declarations ****************
        private string _licenseAssembly;
        private string _trialLicenseFile;

        // settings from common application settings
        private readonly string _commonSettingsPath;

        // settings from user application settings
        private readonly string _applicationDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Talratra\Talratra.Testplan.Author");

        // this folder contains Talratra.AutomationServer.Service.exe.config
        // this file is often edited by the user (outside .NET)
        private readonly string _installationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);


        #endregion ******  Declarations  ****************

        public SettingsHandler() {
            // check if the ApplicationData-Folder exists
            if (!Directory.Exists(_applicationDataPath)) {
                // The trial license file and the fallback settings path both point into this
                // folder, so it must exist first.
                Directory.CreateDirectory(_applicationDataPath);
            }

            _licenseAssembly = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // The license assembly is expected as Norverio.Common.dll beside the executing assembly.
            _licenseAssembly = Path.Combine(_licenseAssembly, "Norverio.Common.dll");
            
            _commonSettingsPath = Properties.Settings.Default.SettingsPath;
            // An empty SettingsPath falls back to the user application data folder; the new value
            // is only written to disk when Save runs later.
            if (_commonSettingsPath == "") {
                Properties.Settings.Default.SettingsPath = _applicationDataPath;
                _commonSettingsPath = _applicationDataPath;
            }
            
            InitLicenseSettings();

        }
        #region ************  Properties  ****************

        public string LicenseAssembly {
            get { return _licenseAssembly; }
        }

        public Norverio.Common.Settings LicenseSettings { get; private set; }
        #endregion ******  Properties  ****************
        
        #region ************  Public methods  ****************
        /// <summary>
        /// saves the settings in the default settings of the service
        /// they become effective after closing and re-opening the service
        /// </summary>
        public void Save() {
            Properties.Settings.Default.LicenseFile = LicenseSettings.LicenseFile;
            Properties.Settings.Default.LicenseServerPort = LicenseSettings.Port;
            Properties.Settings.Default.LicenseServerName = LicenseSettings.ServerName;
            Properties.Settings.Default.TrialCode = LicenseSettings.TrialCode;
            // The mode is stored as text; on load only an exact "LOCAL" means local mode.
            if (LicenseSettings.LocalMode) {
                Properties.Settings.Default.LicenseMode = "LOCAL";
            }
            else {
                Properties.Settings.Default.LicenseMode = "NETWORK";
            }
            Properties.Settings.Default.Save();
        }
        #endregion ******  Public methods  ****************
        

        #region ************ Private methods ****************

        /// <summary>
        /// init the license settings for the service
        /// all settings are retrieved from the project settings in Visual Studio
       /// </summary>
        private void InitLicenseSettings() {
            // create the name of the local license file
            this._trialLicenseFile = Path.Combine(_applicationDataPath, "tr.lic");

            LicenseSettings = new Norverio.Common.Settings();
            LicenseSettings.ApplicationIcon = Resources.logo;
            LicenseSettings.ApplicationName = "Automation Server";
            LicenseSettings.LocalMD5 = "E0465A6E4160EC9267BD51C95524023C";
            LicenseSettings.ClientMachine = Environment.MachineName;
            LicenseSettings.LicenseFile = Properties.Settings.Default.LicenseFile;
            LicenseSettings.LicKey = ApplicationConstants.LICKEY;
            LicenseSettings.MessageBoxErrorTitle = Resources.Msg_TitleError;
            LicenseSettings.MessageBoxInfoTitle = Resources.Msg_TitleInformation;
            LicenseSettings.Port = Properties.Settings.Default.LicenseServerPort;
            LicenseSettings.ServerName = Properties.Settings.Default.LicenseServerName;
            LicenseSettings.TrialCode = Properties.Settings.Default.TrialCode;
            // The trial file is always tr.lic in the user application data folder, regardless of
            // SettingsPath.
            LicenseSettings.TrialFile = _trialLicenseFile;
            LicenseSettings.ProductCode = "RTAS2016";
            // Any stored value other than "LOCAL", including an empty one, selects network mode.
            LicenseSettings.LocalMode = Properties.Settings.Default.LicenseMode == "LOCAL";
        }
        #endregion ****************  Private methods  ****************
        
    }
}
