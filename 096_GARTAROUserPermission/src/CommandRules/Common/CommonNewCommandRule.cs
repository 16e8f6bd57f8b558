using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.Common
{
    /// <summary>
    /// Проверка доступа к обработкам секретарю
    /// </summary>
    [CommandRule("CommonNewCommand")]
    internal class CommonNewCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Типичная команда для создания";

        /// <summary>
        /// Сообщение пользователю об отказе в доступе
        /// </summary>
        public override string WarningMessage => base.WarningMessage;

        /// <summary>
        /// Доступ на основании роли пользователя
        /// </summary>
        /// <param name="accessLevel">Уровень</param>
        public override bool IsAvailable(int accessLevel)
        {
            // The int is cast without a range check, so a value outside CommandUserRole reaches
            // the default branch and is denied.
            switch ((CommandUserRole)accessLevel)
            {
                case CommandUserRole.Superuser:
                case CommandUserRole.Leader:
                // Superuser, Leader and Empl may create; every other role is denied.
                case CommandUserRole.Empl: return true;
                case CommandUserRole.None:
                case CommandUserRole.Guest:
                case CommandUserRole.NoAccess: return false;
                // Any unlisted or unknown role value is denied.
                default: return false;
            }
        }

        /// <summary>
        /// Больше одной роли у пользователя
        /// </summary>
        public override bool IsAvailable(System.Collections.Generic.IList<int> accessLevels)
        {
            // An empty list grants nothing, and a null list makes Select throw
            // ArgumentNullException.
            var roles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            // One granting role anywhere in the list is enough, so [NoAccess, Leader] is allowed.
            return roles.Contains(CommandUserRole.Superuser) || roles.Contains(CommandUserRole.Empl) || roles.Contains(CommandUserRole.Leader);
        }
        #endregion
    }
}
