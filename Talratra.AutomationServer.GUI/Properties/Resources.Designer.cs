using System.Drawing;
using System.Resources;

namespace Talratra.AutomationServer.GUI.Properties
{
    /// <summary>
    /// Strongly typed access to Resources.resx.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager =>
            _resourceManager ?? (_resourceManager = new ResourceManager("Talratra.AutomationServer.GUI.Properties.Resources", typeof(Resources).Assembly));

        internal static Icon logo => (Icon)ResourceManager.GetObject("logo");
    }
}
