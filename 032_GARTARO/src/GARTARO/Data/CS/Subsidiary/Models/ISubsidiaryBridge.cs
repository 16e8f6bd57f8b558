using Interop.Datamart;
using Interop.Mimelio;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Subsidiary.Models
{
    /// <summary>
    /// Интерфейс моста обработки вторичного производства
    /// </summary>
    public interface ISubsidiaryBridge
    {
        /// <summary>
        /// Открывает форму новой карточки вторичного производства
        /// </summary>
        /// <param name="manProcId">Ид процедуры</param>
        /// <param name="owner">Окно-родитель</param>
        void OpenDocumentForm(Guid manProcId, Form owner);

        /// <summary>
        /// Открывает форму старого вторичного производства (заполняет, если есть)
        /// </summary>
        /// <param name="manprocId">Ид процедуры</param>
        /// <param name="subsidiaryInfo">Доменая модель информации о вторичном производстве</param>
        /// <param name="owner">Окно-родитель</param>
        /// <returns>Доменная модель информации о вторичном производстве после открытия формы</returns>
        SubsidiaryInfo OpenOldSubsidiaryForm(Guid manprocId, SubsidiaryInfo subsidiaryInfo, Form owner);

        /// <summary>
        /// Метод получения токена лицензии пользователя
        /// </summary>
        /// <returns>Токен лицензии пользователя</returns>
        string GetLicenseToken();

        /// <summary>
        /// Метод получения признака оплаты поддержки
        /// </summary>
        /// <returns>Признак оплаты поддержки</returns>
        bool GetSupportIsActive();

        /// <summary>
        /// Метод показа окна активации поддержки
        /// </summary>
        void ShowActivateSupportForm();

        /// <summary>
        /// Метод получения признака является ли лицензия триальной
        /// </summary>
        /// <returns>Признак лицензия триальная или нет</returns>
        bool GetIsTrial();

        /// <summary>
        /// Генерация заявки для получения информации в Datamart
        /// </summary>
        /// <param name="manProcID">Процедура</param>
        /// <param name="owner">Окно-родитель</param>
        void OpenPacketRequest(Guid manProcID, Form owner);

        /// <summary>
        /// Устанавливает дату объявления процедуры
        /// </summary>
        /// <param name="manProcId">Ид процедуры</param>
        /// <param name="owner">Окно-родитель</param>
        void SetProcedureDeclarationDateByDialog(Guid manProcId, Form owner);

        /// <summary>
        /// Метод отправки статистики в Datamart
        /// </summary>
        /// <param name="section">Информация раздела интерфейса</param>
        void SendDatamartStatistic(DMStatisticSections section);

        /// <summary>
        /// Метод получения признака наличия подписки на поиск/проверку в ГРО Лайт
        /// </summary>
        /// <returns>Признак наличия подписки на поиск/проверку в ГРО Лайт</returns>
        bool HasMimelioSubscription();

        /// <summary>
        /// Обновляет контролирующих лиц в контактах
        /// </summary>
        /// <param name="manprocId">ИД процедуры</param>
        /// <param name="parentDialog">Родительское окно</param>
        void StartLoadControlPersons(Guid manprocId, IWin32Window parentDialog);

        /// <summary>
        /// Получение списка регионов
        /// </summary>
        /// <returns>Список регионов</returns>
        Dictionary<string, string> GetRegions();
    }
}
