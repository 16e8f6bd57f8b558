using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    #region Собрания работников
    /// <summary>
    /// Проверка доступа к обработкам собрания работников
    /// </summary>
    [CommandRule("DeleteWorkerMeeting")]
    internal class DeleteWorkerMeetingCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Отмена собрания работников должника";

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
            // Superuser, Leader and Empl may cancel a worker meeting; other roles are denied.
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

            // One granting role in the list is enough, matching the single-role check.
            return roles.Contains(CommandUserRole.Superuser) ||  roles.Contains(CommandUserRole.Empl) || roles.Contains(CommandUserRole.Leader);
        }
        #endregion
    }
    /// <summary>
    /// Проверка доступа к обработкам собрания работников
    /// </summary>
    internal class UpdateWorkerMeetingCommandRule
    {
    }
    #endregion
}
