using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace GARTARO.UserPermission.CommandRuleBase
{
    /// Фабрика атрибутов команд (аттрибут CommandRule) классов сохранения в базу формы настроек.
    internal static class CommandFactory
    {

        /// <summary>
        /// One shared instance per name; a later duplicate name overwrites the earlier one.
        /// </summary>
        private static readonly Dictionary<string, ICommandRule<int>> commands = new Dictionary<string, ICommandRule<int>>();

        static CommandFactory()
        {
            // Scans only this interface's own assembly. Marked types need a parameterless
            // constructor, or the type initializer fails.
            var types = typeof(ICommandRule<int>).Assembly.GetTypes().Where(t => typeof(ICommandRule<int>).IsAssignableFrom(t)).ToList();

            foreach (var type in types)
            {
                object[] attrs = type.GetCustomAttributes(typeof(CommandRuleAttribute), false);
                foreach (object attr in attrs)
                {
                    CommandRuleAttribute commandRuleAttribute = attr as CommandRuleAttribute;
                    if (commandRuleAttribute != null)
                    {
                        commands[commandRuleAttribute.CommandName] = Activator.CreateInstance(type) as ICommandRule<int>;
                    }
                }
            }
        }

        /// Получить экземпляр класса сохранения в базу формы настроек по строке команды.
        /// Класс должен быть аттрибутирован атрибутом <see cref="CommandRuleAttribute"/>
        public static ICommandRule<int> Get(string commandName)
        {
            ICommandRule<int> res = null;
            // Unknown names give null, a null name throws, and matching is case-sensitive.
            commands.TryGetValue(commandName, out res);
            return res;
        }

        /// Описания всех экземпляров классов сохранения в базу формы настроек по атрибутам CommandRule.
        public static IEnumerable<string> Descriptions
        {
            get
            {
                // Order follows dictionary enumeration, which is not guaranteed.
                foreach (var pair in commands)
                {
                    yield return pair.Value.Description;
                }
            }
        }
    }
}
