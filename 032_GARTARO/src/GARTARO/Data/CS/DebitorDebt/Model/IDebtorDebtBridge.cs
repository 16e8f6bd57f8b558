using System;
using System.Collections.Generic;
using System.Windows.Forms;
using gartaro.datamart;
using GARTARO.Domain;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    // Мост для работы с формами задолжности
    public interface IDebtorDebtBridge
    {
        // Проверка есть ли подписка
        bool HasMimelioSubscribe { get; }

        // Проверка есть ли лицензия
        bool HasSupportLicense { get; }
        
        // Получить лицензионный токен
        string LicenseToken { get; }

        // Открываем форму с Документом
        void OpenDocumentForm(Guid documentId, Guid actionId, Guid manProcId, Form owner, Guid debtorDebtId);

        // Открытие каталога Mimelio
        string OpenLookup();

        // Заказать ЕГРЮЛ
        void OpenDocEGRUL(string inn, string ogrn, string name, Form owner);
        
        // Получить текущего пользователя
        User GetCurrentUser();

        // Получить текущий тип проекта
        ProjectGroup GetCurrentProjectGroup();

        // Конвертация из Dictionary в ContactFull
        OBVEVO.Analytics.Serialization.ContactFull GetContactFull(Dictionary<string, object> contactDictionary);

        // Сответствия информации с Mimelio
        OBVEVO.Data.ContactDS.ContactRow SetInfoContact(
            OBVEVO.Data.ContactDS.ContactRow contactRow,
            OBVEVO.Analytics.Serialization.ContactFull infoContactMimelio,
            Dictionary<string, object> infoContact,
            string debitorName);

        // Работа с датамартом
        void SendStatisticsToDatamartCreateDebtorDebt();
        
        // Добавить поступления
        string AddIncome(Guid debtorDebtId, Form owner);
        
        /// <summary>
        /// Добавление поступлений по ОМС
        /// </summary>
        /// <param name="sourceIncome">Примечание</param>
        OBVEVO.Data.AccountDS.AccountTransactionRow AddIncome(IWin32Window owner, string sourceIncome = "");
        
        // Открыть карточку поступления
        void OpenIncomeProps(Guid idIncome, Form owner);

        /// <summary>
        /// The datamart statistics calls send one usage event each and return nothing.
        /// </summary>
        void SendStatisticsToDatamartSpecifyRepaidSum();
        void SendStatisticsToDatamartAddRepayment();
        void SendStatisticsToDatamartAddIncome();
        void SendStatisticsToDatamartSaveSelectedIncome();
        void SendStatisticsToDatamartAddPhoto();
        /// <summary>
        /// Returns the exposure settings.
        /// </summary>
        Exposure_settings GetExposureSettings();
        /// <summary>
        /// Opens the external site; returns nothing.
        /// </summary>
        void OpenDordadorRu();
    }
}
