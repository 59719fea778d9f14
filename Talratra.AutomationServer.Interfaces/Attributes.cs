/*
 * Declares two marker attributes with no members; each can be applied at most once, and only to
 * classes.
 */
using System;

namespace Talratra.AutomationServer.Interfaces
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class JobHandlerAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class JobDefinitionAttribute : Attribute
    {
    }
}
