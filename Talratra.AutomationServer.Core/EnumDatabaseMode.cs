/*
 * Names the two database modes, XML and SQLServer.
 */
namespace Talratra.AutomationServer.Core
{
    public enum EnumDatabaseMode
    {
        XML,
        SQLServer
    }
}
