/*
 * Holds the server's data handler and its property factory. Init picks a data handler from the
 * settings' database mode and hands it the job definitions, while the property factory exists from
 * construction. Datahandler stays null until Init runs with a mode it handles.
 */
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.Interfaces;
using System.Collections.Generic;

namespace Talratra.AutomationServer.Core
{
    public class AutomationServer
    {
        private IDatahandler _datahandler;

        public void Init(ServerSettings settings, List<IJobDefinition> jobDefinitionList)
        {
            // Only XML mode creates a handler; any other mode leaves _datahandler as it was.
            switch (settings.DatabaseMode)
            {
                case EnumDatabaseMode.XML:
                    _datahandler = new XMLDatahandler(settings.XMLDatabaseFileName, jobDefinitionList);
                    break;
                default:
                    break;
            }
        }

        public IDatahandler Datahandler
        {
            get
            {
                return _datahandler;
            }
        }

        private IPropertyFactory _propertyFactory = new PropertyFactory();

        public IPropertyFactory PropertyFactory
        {
            get
            {
                return _propertyFactory;
            }
        }
    }
}
