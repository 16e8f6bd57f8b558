using GARTARO.UserPermission.CommandRuleBase;

namespace GARTARO.UserPermission.CommandRules.Common
{
    /// <summary>
    /// Проверка доступа к обработкам записи руководителю
    /// </summary>
    [CommandRule("CommonLeaderCreateCommand")]
    internal class CommonLeaderCreateCommandRule : CommandRule
    {
        #region Проверка доступов
        /// <summary>
        /// Описание функции
        /// </summary>
        public override string Description => $"Команда \"Создать\" для руководителя и выше";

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
            // Unlike CommonNewCommand, Empl is excluded here; only Leader and Superuser pass.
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
