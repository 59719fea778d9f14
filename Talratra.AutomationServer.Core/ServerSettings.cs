/*
 * Settings that Init reads to choose and locate the job database.
 */
namespace Talratra.AutomationServer.Core
{
    public class ServerSettings
    {
        public EnumDatabaseMode DatabaseMode { get; set; }

        public string XMLDatabaseFileName { get; set; }
    }
}
