/*
 * The kinds of value a job property can hold, each with a fixed numeric code.
 */
namespace Talratra.AutomationServer.Interfaces
{
    public enum EnumPropertyType
    {
        Text = 0,
        Bool = 1,
        Numeric = 2,
        List = 3
    }
}
