/*
 * Defines a job type with one numeric setting, ExecutionTime, which defaults to 30, ranges from 1
 * to 86400 and uses no decimal places. Init must run with a property factory before Properties
 * holds anything; until then the list is empty.
 */
using Talratra.AutomationServer.Interfaces;
using System.Collections.Generic;

namespace Talratra.AutomationServer.TestJob
{
    [JobDefinitionAttribute]
    public class TestJobDefinition : IJobDefinition
    {
        public List<IProperty> Properties { get; private set; } = new List<IProperty>();

        public TestJobDefinition()
        {

        }

        public string DisplayName { get { return "AutomationServer Test Job"; } }

        public string JobDefinitionId { get { return "TESTJOB"; } }       
                
        IPropertyFactory _propertyFactory;
        public void Init(IPropertyFactory propertyFactory)
        {
            _propertyFactory = propertyFactory;

            // Each call to Init appends another ExecutionTime entry, so Properties grows if Init
            // runs more than once.
            InitProperties();
        }
                
        void InitProperties()
        {
            var itemExecutionTime = _propertyFactory.CreateNumeric("ExecutionTime", "Execution Time", 30);
            itemExecutionTime.MinValue = 1;
            // 1440 * 60 evaluates to 86400.
            itemExecutionTime.MaxValue = 1440 * 60;
            itemExecutionTime.DecimalPlaces = 0;

            Properties.Add(itemExecutionTime);            
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
