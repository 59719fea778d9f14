/*
 * A list property whose selectable choices are held in ListItems.
 */
using System.Collections.Generic;

namespace Talratra.AutomationServer.Interfaces
{
    public interface IPropertyList : IProperty
    {
        List<IListValue> ListItems { get; }
    }
}
