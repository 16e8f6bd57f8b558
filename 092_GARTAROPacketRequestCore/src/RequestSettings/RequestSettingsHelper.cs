using System.Collections.Generic;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.RequestSettings
{
    public class RequestSettingsHelper
    {
        /// <summary>
        /// Each key becomes one setting with its display name; CalendarDays keeps the default of
        /// RequestSetting.
        /// </summary>
        internal static List<RequestSetting> MapRequestDaysPair(Dictionary<RequestTypeEnum, string> requestDaysPair)
        {
            var settings = new List<RequestSetting>();
            foreach (var pair in requestDaysPair)
            {
                var setting = new RequestSetting() {RequestType = pair.Key, DocumentName = pair.Value};
                settings.Add(setting);
            }

            return settings;
        }

        /// <summary>
        /// Every request type that appears in the settings list must have an entry here, because
        /// GetContent builds the list only from these keys.
        /// </summary>
        internal static Dictionary<RequestTypeEnum, string> DefaultRequestNamePairs = new Dictionary
            <RequestTypeEnum, string>()
            {
                {RequestTypeEnum.KommersantRequest, "Заявка-договор в Коммерсантъ"},
                {RequestTypeEnum.Inspection, "Запрос в ИФНС"},
                {RequestTypeEnum.GIBDD, "Запрос в ГИБДД"},
                {RequestTypeEnum.Bank, "Запрос в банки"},            
                {RequestTypeEnum.SSP, "Запрос в ССП"},
                {RequestTypeEnum.GimsRequest, "Запрос в ГИМС"},
                {RequestTypeEnum.Gosteh, "Запрос в Гостехнадзор"},
                {RequestTypeEnum.Rosimushestvo, "Запрос в Росимущество"},
                {RequestTypeEnum.AdminPersonRequest, "Запрос руководителю"},
                {RequestTypeEnum.RosreestrPropsActivity, "Уведомление в Росреестр"},
                {RequestTypeEnum.DebtorUnionRequest, "Запрос должнику"},
                {RequestTypeEnum.EGRNRequestr, "Запрос в ЕГРН"},
                {RequestTypeEnum.RequestZAGS, "Запрос в ЗАГС"},
                {RequestTypeEnum.RequestBTI, "Запрос в БТИ"},
                {RequestTypeEnum.RequestROSPATENT, "Запрос в Роспатент"},
                {RequestTypeEnum.RequestLombard, "Запрос в ломбард"},
                {RequestTypeEnum.RequestWorkCenter, "Запрос в Службу занятости"},
                {RequestTypeEnum.RequestAdministration, "Запрос в Администрацию"},
                {RequestTypeEnum.EmployerPersonRequest, "Запрос работодателю"},
                {RequestTypeEnum.RequestRostehnadzor, "Запрос в Ростехнадзор"},
                {RequestTypeEnum.RequestRosavia, "Запрос в Росавиацию"},
                {RequestTypeEnum.BCIR, "Запрос в БКИ"},
                {RequestTypeEnum.NSISS, "Запрос в АО \"НСИС\""},
                {RequestTypeEnum.RequestUVM, "Запрос в УВМ"},
                {RequestTypeEnum.Depository, "Запрос депозитарию"},
                {RequestTypeEnum.R2, "Запрос регистратору ценных бумаг"},
                {RequestTypeEnum.RequestSFR, "Запрос в СФР"},
                {RequestTypeEnum.BCIRCCKI, "Запрос в ЦККИ через БКИ"},
                {RequestTypeEnum.RequestRosgvardiya, "Запрос по оружию в Росгвардию"},
            };
    }
}
