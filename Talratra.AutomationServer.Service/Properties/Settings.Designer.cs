using System.Configuration;

namespace Talratra.AutomationServer.Service.Properties
{
    /// <summary>
    /// The program's user-scoped settings; Save keeps them for the next start.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting, DefaultSettingValue("")]
        public string SettingsPath
        {
            get { return (string)this["SettingsPath"]; }
            set { this["SettingsPath"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("")]
        public string LicenseFile
        {
            get { return (string)this["LicenseFile"]; }
            set { this["LicenseFile"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("27000")]
        public int LicenseServerPort
        {
            get { return (int)this["LicenseServerPort"]; }
            set { this["LicenseServerPort"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("localhost")]
        public string LicenseServerName
        {
            get { return (string)this["LicenseServerName"]; }
            set { this["LicenseServerName"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("")]
        public string TrialCode
        {
            get { return (string)this["TrialCode"]; }
            set { this["TrialCode"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("NETWORK")]
        public string LicenseMode
        {
            get { return (string)this["LicenseMode"]; }
            set { this["LicenseMode"] = value; }
        }
    }
}
