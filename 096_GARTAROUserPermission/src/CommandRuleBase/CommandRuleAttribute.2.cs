/*
 * Marks a rule class with the command name that CommandFactory registers its instance under.
 */
using System;

namespace GARTARO.UserPermission.CommandRuleBase
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    internal class CommandRuleAttribute : Attribute
    {
        public string CommandName { get; set; }
    }
}
