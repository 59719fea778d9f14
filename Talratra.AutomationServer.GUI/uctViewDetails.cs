using System.Windows.Forms;

namespace Talratra.AutomationServer.GUI
{
    /// <summary>
    /// The details view the main window shows instead of the job list; it is handed no data.
    /// </summary>
    public class uctViewDetails : UserControl
    {
        public uctViewDetails()
        {
            Dock = DockStyle.Fill;
        }
    }
}
