/*
 * Tests that the property types made by PropertyFactory turn values into text and back, and what
 * they give for text they cannot read.
 */
using Talratra.AutomationServer.Core;
using Talratra.AutomationServer.Interfaces;
using Xunit;

namespace Talratra.AutomationServer.Tests
{
    public class PropertyTests
    {
        /// <summary>
        /// Wraps the value in a PropertyValue under the property's internal name, saves it to text,
        /// and reads the text back through the property's own parser.
        /// </summary>
        private static object RoundTrip(IProperty property, object value) =>
            property.GetValueFromString(new Core.Data.PropertyValue(property.InternalName, value).SaveToString()).Value;

        [Fact]
        public void ValuesSurviveSaveToStringAndGetValueFromString()
        {
            var factory = new PropertyFactory();
            Assert.Equal("mail@host", RoundTrip(factory.CreateText("T", "Text", ""), "mail@host"));
            Assert.Equal(true, RoundTrip(factory.CreateBool("B", "Bool", false), true));
            Assert.Equal(2.5, RoundTrip(factory.CreateNumeric("N", "Numeric", 1), 2.5));
            var list = factory.CreateList("L", "List");
            list.ListItems.Add(factory.CreateListValue("a", "A"));
            var b = factory.CreateListValue("b", "B");
            list.ListItems.Add(b);
            // A list value comes back as the same list item instance, not as a copy.
            Assert.Same(b, RoundTrip(list, b));
        }

        [Fact]
        public void UnreadableTextGivesTheDefault()
        {
            var factory = new PropertyFactory();
            // Text that does not parse gives the property's default: true here, 30 for the
            // numeric.
            Assert.Equal(true, factory.CreateBool("B", "Bool", true).GetValueFromString("yes").Value);
            Assert.Equal(30d, factory.CreateNumeric("N", "Numeric", 30).GetValueFromString("abc").Value);
            var list = factory.CreateList("L", "List");
            // A list without a default gives null for a name that is not among its items; once a
            // default is set, that default item is returned.
            Assert.Null(list.GetValueFromString("x").Value);
            list.DefaultValue = factory.CreateListValue("a", "A");
            Assert.Same(list.DefaultValue, list.GetValueFromString("x").Value);
        }
    }
}
