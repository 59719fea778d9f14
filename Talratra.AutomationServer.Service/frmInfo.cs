/*
 * Shows a dialog with the assembly version, machine name, MAC address and license state, and lets
 * the user switch licensing between a local license file and a server name with port. Init must
 * run before the form is used: it stores the settings, license data and application, fills the
 * fields and applies field states. The local radio button drives UpdateFieldState, which enables
 * either the file picker or the server fields. Saving compares the active mode's fields with the
 * stored settings, writes and persists them only when they differ, and then closes the form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Norverio.Common;
using Talratra.AutomationServer.Service.Properties;



namespace Talratra.AutomationServer.Service
{
    public partial class frmInfo : Form
    {
        #region Attributes
        /// <summary>
        /// Assigned only in Init and null until then; UpdateFieldState and btnSave_Click read them.
        /// </summary>
        private Norverio.Common.Settings _licenseSettings;
        private LicenseData _licenseData;
        private ServiceApplication _application;
        #endregion

        #region Constructors
        public frmInfo()
        {
            InitializeComponent();
            this.Icon = Resources.logo;

            this.pictureBox1.Image = Resources.bn02;
        }

        #endregion

        #region Methods
        public void Init( Norverio.Common.Settings licenseSettings, LicenseData licenseData, ServiceApplication application )
        {
            this._licenseSettings = licenseSettings;
            this._licenseData = licenseData;
            this._application = application;


            this.lblVersion.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

            this.txtHostName.Text = System.Environment.MachineName;
            this.txtMAC.Text = _licenseData.MACAddress;
            switch ( this._licenseData.State )
            {
                case EnumLicenseState.ValidLicense:
                    this.txtLicenseState.Text = Resources.LicenseState_Valid;
                break;

                case EnumLicenseState.TrialLicense:
                    this.txtLicenseState.Text = Resources.LicenseState_Trial;
                break;

                default:
                    this.txtLicenseState.Text = Resources.LicenseState_InValid;
                break;
            }

            // Changing Checked raises CheckedChanged, which runs UpdateFieldState against
            // _licenseSettings, so the fields above must already be assigned.
            this.rdbLocal.Checked = this._licenseSettings.LocalMode;
            this.rdbNetwork.Checked = !this._licenseSettings.LocalMode;

            if ( this._licenseSettings.LocalMode )
            {
                this.txtLicenseFile.Text = this._licenseSettings.LicenseFile;
            }
            else
            {
                this.txtServerName.Text = this._licenseSettings.ServerName;
                this.txtPort.Text = this._licenseSettings.Port.ToString();
            }
            // Called explicitly because CheckedChanged only fires on a change: with LocalMode
            // false, rdbLocal stays unchecked and no event unlocks the server fields the designer
            // made read-only.
            this.UpdateFieldState();
        }

        /// <summary>
        /// Local mode enables the file picker and empties and locks the server fields; network mode
        /// unlocks them and reloads the stored values, dropping any unsaved edits. The license file
        /// text is left as is in both cases.
        /// </summary>
        private void UpdateFieldState()
        {
            this.btnSelectLicenseFile.Enabled = this.rdbLocal.Checked;
            this.txtServerName.ReadOnly = this.rdbLocal.Checked;
            this.txtPort.ReadOnly = this.rdbLocal.Checked;
            if ( this.rdbLocal.Checked )
            {
                this.txtServerName.Text = "";
                this.txtPort.Text = "";
            }
            else
            {
                this.txtServerName.Text = this._licenseSettings.ServerName;
                this.txtPort.Text = this._licenseSettings.Port.ToString();
            }
        }
        #endregion

        #region EventHandlers
        private void rdbLocal_CheckedChanged(object sender, EventArgs e)
        {
            this.UpdateFieldState();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            bool SettingsModified = false;
            int serverPort = 0;
            // Modification starts as a mode change; only the active mode's fields are compared
            // after that, with names compared ignoring case.
            SettingsModified = (this.rdbLocal.Checked != this._licenseSettings.LocalMode);
            if (this.rdbLocal.Checked)
            {
                SettingsModified = SettingsModified || !(string.Equals(this._licenseSettings.LicenseFile, this.txtLicenseFile.Text, StringComparison.OrdinalIgnoreCase)); 
            }
            else
            {
                SettingsModified = SettingsModified || !(string.Equals(this._licenseSettings.ServerName, this.txtServerName.Text, StringComparison.OrdinalIgnoreCase)); 
                // TryParse leaves 0 on bad or empty text, then the value is clamped to 0..32767:
                // "70000" becomes 32767, "" becomes 0.
                Int32.TryParse( this.txtPort.Text, out serverPort );
                serverPort = Math.Min( serverPort, 32767 );
                serverPort = Math.Max( serverPort, 0 );
                SettingsModified = SettingsModified || !(this._licenseSettings.Port == serverPort);
            }

            if (SettingsModified)
            {
                // All four values are written whatever the mode, so a local save stores port 0 and
                // the emptied server name, while a network save keeps the license file text.
                this._licenseSettings.LocalMode = this.rdbLocal.Checked;
                this._licenseSettings.LicenseFile = this.txtLicenseFile.Text;
                this._licenseSettings.ServerName = this.txtServerName.Text;
                this._licenseSettings.Port = serverPort;

                this._application.SettingsHandler.Save();
                MessageBox.Show(  Resources.Msg_RestartApplication, Resources.Msg_TitleInformation, MessageBoxButtons.OK, MessageBoxIcon.Information );
            }
            // The form closes whether or not anything was saved.
            this.Close();
        }

        // Ensures that only digits are entered into the Port field
        private void txtPort_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Codes 48 to 57 are the characters 0 to 9 and 8 is backspace; setting Handled to true
            // discards every other typed character.
            int keyCode = Convert.ToInt16( e.KeyChar );
            if ( ( keyCode >= 48 & keyCode <= 57 ) | ( keyCode == 8 ) /* Backspace */ )
            {
                e.Handled = false;
            }
            else
            {
                e.Handled = true;
            }
        }

        private void btnSelectLicenseFile_Click(object sender, EventArgs e)
        {
            // Repeats the Enabled check from UpdateFieldState; CheckFileExists keeps the dialog
            // from returning the name of a missing file, and the path is copied only on OK.
            if ( this.rdbLocal.Checked )
            {
                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Filter = "";
                ofd.CheckFileExists = true;
                if ( ofd.ShowDialog() == DialogResult.OK )
                {
                    this.txtLicenseFile.Text = ofd.FileName;
                }
            }
        }
        #endregion
    }
}
