using OBVEVO.Data;

namespace GARTARO.Data.CS.Subsidiary.Models
{
    /// <summary>
    /// Интерфейс моста перехода от вторичного производства в должника
    /// </summary>
    public interface ISubsidiaryToDebtorBridge
    {
        /// <summary>
        /// Создает модель кредитора/контрагента по строке контакта
        /// </summary>
        /// <param name="contactRow">Строка таблицы контакта</param>
        /// <param name="isPhysical">Признак физического лица</param>
        /// <returns>Модель вкладки контакта</returns>
        object ConstructContactModel(ContactDS.ContactRow contactRow, bool isPhysical = false);
    }
}
