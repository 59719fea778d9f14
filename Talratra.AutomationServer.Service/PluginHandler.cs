/*
 * Scans the application's plugin folder when constructed and builds two lists from the DLLs found
 * there: job definitions, created and initialised with the server's property factory, and job
 * handlers, which the job processor searches. Types are picked by JobDefinitionAttribute or
 * JobHandlerAttribute and need a public parameterless constructor. Failures while creating a type
 * are reported in a message box, while files that cannot be loaded or inspected are skipped
 * silently.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Talratra.AutomationServer.Interfaces;
using Talratra.AutomationServer.Service.Properties;

namespace Talratra.AutomationServer.Service
{
    public class PluginHandler
    {
        ServiceApplication _serviceApplication;

        List<IJobDefinition> _jobDefinitionList = new List<IJobDefinition>();
        public List<IJobDefinition> JobDefinitionList { get { return _jobDefinitionList; } }

        List<IJobHandler> _jobHandlerList = new List<IJobHandler>();
        public List<IJobHandler> JobHandlerList { get { return _jobHandlerList; } }

        public PluginHandler(ServiceApplication serviceApplication)
        {
            _serviceApplication = serviceApplication;

            LoadPlugins();
        }

        private void LoadPlugins()
        {
            bool hasError = false;

            // Only the top folder is searched, and the lists, and so handler matching, follow the
            // order GetFiles returns.
            string[] dllFileNames = Directory.GetFiles(_serviceApplication.PluginPath, "*.dll");
            foreach(string dllFileName in dllFileNames)
            {
                try
                {
                    Assembly assembly = Assembly.LoadFile(dllFileName);

                    // The error flag is cleared for each file, so a failure in one DLL does not
                    // stop later DLLs from loading.
                    hasError = false;

                    if (assembly != null)
                    {
                        foreach (Type type in assembly.GetTypes())
                        {
                            if (type.GetCustomAttributes(typeof(JobDefinitionAttribute), true).Length > 0)
                            {
                                try
                                {
                                    IJobDefinition jobDefinition = type.GetConstructor(Type.EmptyTypes).Invoke(null) as IJobDefinition;
                                    // A type that is not an IJobDefinition yields null here, and
                                    // the resulting exception is reported like any other
                                    // construction error.
                                    jobDefinition.Init(_serviceApplication.AutomationServer.PropertyFactory);
                                    _jobDefinitionList.Add(jobDefinition);
                                }
                                catch (Exception ex)
                                {
                                    hasError = true;

                                    string message = ex.Message;
                                    if (ex.InnerException != null)
                                        message = ex.InnerException.Message;

                                    MessageBox.Show("An error occured while loading the plugin '" + Path.GetFileName(dllFileName) + "'" + Environment.NewLine + Environment.NewLine + "Details: " + message, Resources.Msg_TitleError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }

                            // Handlers are skipped once a definition in the same DLL has failed; a
                            // failing handler itself does not set the flag.
                            if (type.GetCustomAttributes(typeof(JobHandlerAttribute), true).Length > 0 & !hasError)
                            {
                                try
                                {
                                    IJobHandler JobHandler = type.GetConstructor(Type.EmptyTypes).Invoke(null) as IJobHandler;
                                    _jobHandlerList.Add(JobHandler);
                                }
                                catch (Exception ex)
                                {
                                    string message = ex.Message;
                                    if (ex.InnerException != null)
                                        message = ex.InnerException.Message;

                                    MessageBox.Show("An error occured while loading the plugin '" + Path.GetFileName(dllFileName) + "'" + Environment.NewLine + Environment.NewLine + "Details: " + message, Resources.Msg_TitleError, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }

                            // After a definition error the remaining types of this DLL are not
                            // examined, though items already added stay in the lists.
                            if (hasError == true)
                                break;
                        }
                    }
                }
                catch (Exception) { }
            }
        }
    }
}
