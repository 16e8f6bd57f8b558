using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.Action
{
    /// <summary>
    /// Проверка доступа к обработкам создания нового документа
    /// </summary>
    [CommandRule("NewAction")]
    internal class NewActionCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Шаблон нового мероприятия";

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
            // Only Superuser and Leader pass the single-role check.
            switch ((CommandUserRole)accessLevel)
            {
                case CommandUserRole.Superuser:
                case CommandUserRole.Leader: return true;
                case CommandUserRole.None:
                case CommandUserRole.Empl:
                case CommandUserRole.Guest:
                case CommandUserRole.NoAccess: return false;
                // Unknown role values are denied.
                default: return false;
            }
        }
        /// <summary>
        /// This differs from the single-role check: only Superuser in the list grants access, so
        /// [Leader] alone is denied.
        /// </summary>
        public override bool IsAvailable(System.Collections.Generic.IList<int> accessLevels)
        {
            // An empty list is denied, and a null list makes Select throw ArgumentNullException.
            return accessLevels.Select(al => (CommandUserRole)al).ToList().Contains(CommandUserRole.Superuser);
        }
        #endregion
    }

    /// <summary>
    /// Проверка доступа к обработкам создания нового документа
    /// </summary>
    [CommandRule("NewTemplateDoc")]
    internal class NewTemplateDocCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Шаблон нового документа";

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
            // Document templates are open to Empl as well, unlike NewAction.
            switch ((CommandUserRole)accessLevel)
            {
                case CommandUserRole.Superuser:
                case CommandUserRole.Leader:
                case CommandUserRole.Empl: return true;
                case CommandUserRole.None:
                case CommandUserRole.Guest:
                case CommandUserRole.NoAccess: return false;
                // Unknown role values are denied.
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

            // Any one of Superuser, Empl or Leader grants access, matching the single-role check.
            return roles.Contains(CommandUserRole.Superuser) || roles.Contains(CommandUserRole.Empl) || roles.Contains(CommandUserRole.Leader);
        }
        #endregion
    }
}
