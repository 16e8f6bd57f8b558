using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRuleBase
{
    /// <summary>
    /// Интерфейс правила управления уровнем доступа к команде над объектом (реализует паттерн декоратор)
    /// </summary>
    internal abstract class CommandRule : ICommandRule<int>
    {
        /// <summary>
        /// This is the default denial text returned by WarningMessage; every rule shown returns it
        /// unchanged through base.WarningMessage.
        /// </summary>
        public const string MSG_FAILED_OPERATION_RIGHTS = "Недостаточно прав для проведения данной операции. Обратитесь к администраторам системы.";

        /// <summary>
        /// Описание функции
        /// </summary>
        public virtual string Description
        {
            // Each rule must override this, because reading it on a rule that does not throws
            // NotImplementedException.
            get
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Сообщение пользователю об отказе в доступе
        /// </summary>
        public virtual string WarningMessage => MSG_FAILED_OPERATION_RIGHTS;

        /// <summary>
        /// Доступ к функциям ВЕБ-сервисов
        /// </summary>
        /// <param name="accessLevel">Уровень пользователя</param>
        /// <returns>true - права есть, false - прав нет</returns>
        public virtual bool IsAvailable(int accessLevel)
        {
            // A rule that does not override this overload throws instead of denying, so the caller
            // gets an exception rather than false.
            throw new NotImplementedException();
        }
        /// <summary>
        /// This is the multi-role overload; the Leader-only rules do not override it, so calling it
        /// on them throws.
        /// </summary>
        public virtual bool IsAvailable(System.Collections.Generic.IList<System.Int32> accessLevels)
        {
            // The throw here means an unimplemented check never silently grants or denies access.
            throw new NotImplementedException();
        }
    }

    /// <summary>
    /// Класс аттрибута правила управления уровнем доступа к команде над объектом (реализует паттерн декоратор)
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
    internal class CommandRuleAttribute : Attribute
    {
        #region Properties
        /// <summary>
        /// This is the command key the rule is registered under; AllowMultiple lets one class carry
        /// several keys.
        /// </summary>
        public string CommandName { get; set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Inherited = false means a subclass does not pick up its parent's command names and must
        /// declare its own.
        /// </summary>
        public CommandRuleAttribute(string commandName)
        {
            CommandName = commandName;
        }
        #endregion
    }

}
