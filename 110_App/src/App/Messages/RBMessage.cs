/*
 * Maps command names to shared validator instances. Classes are tagged with CommandAttribute, and
 * the static constructor of CommandRegistry scans the assembly that defines IValueValidator<int>.
 * It creates one instance per attribute through the parameterless constructor, and GetCommand
 * looks instances up by name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using amod.rsks.seed;

namespace App.Messages
{
    /// <summary>
    /// AllowMultiple lets one class register under several names. With Inherited false and the scan
    /// passing false, a subclass is not registered through its base class's attribute.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
    class CommandAttribute : Attribute
    {
        private string foCommandName;
        public CommandAttribute(string commandName)
        {
            CommandName = commandName;
        }

        public string CommandName
        {
            get { return foCommandName; }
            set { foCommandName = value; }
        }
    }

    static class CommandRegistry
    {
        private static readonly Dictionary<string, IValueValidator<int>> foDictionary;

        static CommandRegistry()
        {
            foDictionary = new Dictionary<string, IValueValidator<int>>();

            var allTypes = typeof(IValueValidator<int>).Assembly.GetTypes();

            foreach(var type2 in allTypes.Where(type => typeof(IValueValidator<int>).IsAssignableFrom(type)).ToList())
            {
                foreach(var attr in type2.GetCustomAttributes(typeof(CommandAttribute), false))
                {
                    var attr2 = attr as CommandAttribute;
                    if(attr2 != null)
                    {
                        // A repeated name overwrites the earlier entry, so the last type scanned
                        // wins.
                        foDictionary[attr2.CommandName] = Activator.CreateInstance(type2) as IValueValidator<int>;
                    }
                }
            }
        }
        public static IValueValidator<int> GetCommand(string commandName)
        {
            IValueValidator<int> command = null;
            // Returns null for an unknown name; a null name makes the dictionary throw
            // ArgumentNullException.
            foDictionary.TryGetValue(commandName, out command);

            return command;
        }

        public static IEnumerable<string> GetCommandNames()
        {
            foreach(var item in foDictionary)
            {
                // Yields each registered instance's ErrorMessage, not the dictionary key.
                yield return item.Value.ErrorMessage;
            }
        }
    }
}
