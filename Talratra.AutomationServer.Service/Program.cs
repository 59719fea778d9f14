/*
 * Starts the Windows Forms application: creates the service application, hands it to the main form
 * through Init, and runs the message loop until that form closes.
 */
using System;
using System.Windows.Forms;

namespace Talratra.AutomationServer.Service
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            ServiceApplication serviceApplication = new ServiceApplication();
            frmMain mainForm = new frmMain();
            mainForm.Init(serviceApplication);

            Application.Run(mainForm);
        }
    }
}
