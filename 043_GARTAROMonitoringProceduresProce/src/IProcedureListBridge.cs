using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.ProcedureList {
    /// <summary>
    /// Link from the list to the host application for regions, the current user, the edition check
    /// and the result settings.
    /// </summary>
    public interface IProcedureListBridge {
        /// <summary>
        /// Получение словаря регионов
        /// </summary>
        /// <returns>Словарь, где ключ - это код региона, значение - название региона.</returns>
        Dictionary<int, string> GetRegions();

        /// <summary>
        /// Получение идентификатора текущего пользователя
        /// </summary>
        System.Guid GetCurrentUserId();

        /// <summary>
        /// Доступна ли регистрация данных
        /// </summary>
        bool IsEnterprise();

        /// <summary>
        /// Фикс настроек раздела "Результат процедуры" на форме карточки процедуры, если процедура закрыта "плохим" статусом
        /// </summary>
        void FixSettingsIfClosedProcedure();
    }
}
