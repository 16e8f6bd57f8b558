using GARTARO.UserPermission.CommandRuleBase;

namespace GARTARO.UserPermission.CommandRules.Common
{
    /// <summary>
    /// Проверка доступа к обработкам обновления руководителю и выше
    /// </summary>
    [CommandRule("CommonLeaderUpdateCommand")]
    internal class CommonLeaderUpdateCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Команда \"Изменить\" для руководителя и выше";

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
            // Only Superuser and Leader pass; Empl is denied, unlike CommonUpdateCommand.
            switch ((CommandUserRole)accessLevel)
            {
                case CommandUserRole.Superuser:
                // This class has no list overload, so a multi-role check reaches the base method
                // and throws NotImplementedException.
                case CommandUserRole.Leader: return true;
                case CommandUserRole.None:
                case CommandUserRole.Empl:
                case CommandUserRole.Guest:
                case CommandUserRole.NoAccess: return false;
                // Unknown role values are denied.
                default: return false;
            }
        }
        #endregion
    }
}
