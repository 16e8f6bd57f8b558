/*
 * Holds the built-in table of request types with their display document names and turns it into
 * fresh RequestSetting objects. The controller uses this list as the full set of settings it
 * shows, so a request type absent from the table never appears there, even if a setting for it is
 * stored.
 */
using System.Collections.Generic;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.RequestSettings
{
    public class RequestSettingsHelper
    {
        /// <summary>
        /// Creates one setting per pair with RequestType and DocumentName set. CalendarDays keeps
        /// whatever RequestSetting starts with until the controller copies a stored value. The
        /// order follows dictionary enumeration, but GetContent re-sorts by name.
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
        /// Keys are unique because Add in the collection initializer throws on a duplicate during
        /// type initialisation. The field is static and writable, so changing it alters what every
        /// later GetContent call returns. Types absent here, such as RealEstate or EGRN_FULL, have
        /// no editable setting.
        /// </summary>
        internal static Dictionary<RequestTypeEnum, string> DefaultRequestNamePairs = new Dictionary
            <RequestTypeEnum, string>()
            {
                {RequestTypeEnum.Other, "Заявка-договор в Коммерсантъ"},
                {RequestTypeEnum.Account, "Запрос в ИФНС"},
                {RequestTypeEnum.Transport, "Запрос в ГИБДД"},
                {RequestTypeEnum.BankRequest, "Запрос в банки"},            
                {RequestTypeEnum.Bailiffs, "Запрос в ССП"},
                {RequestTypeEnum.GIMS, "Запрос в ГИМС"},
                {RequestTypeEnum.Gostekhnadzor, "Запрос в Гостехнадзор"},
                {RequestTypeEnum.Rosimushchestvo, "Запрос в Росимущество"},
                {RequestTypeEnum.Director, "Запрос руководителю"},
                {RequestTypeEnum.NotificationInFederalRegistrationService, "Уведомление в Росреестр"},
                {RequestTypeEnum.Debtor, "Запрос должнику"},
                {RequestTypeEnum.EGRN, "Запрос в ЕГРН"},
                {RequestTypeEnum.RegistryOffice, "Запрос в ЗАГС"},
                {RequestTypeEnum.BTI, "Запрос в БТИ"},
                {RequestTypeEnum.Rospatent, "Запрос в Роспатент"},
                {RequestTypeEnum.Pawnshop, "Запрос в ломбард"},
                {RequestTypeEnum.EmploymentService, "Запрос в Службу занятости"},
                {RequestTypeEnum.Administration, "Запрос в Администрацию"},
                {RequestTypeEnum.Employer, "Запрос работодателю"},
                {RequestTypeEnum.Rostechnadzor, "Запрос в Ростехнадзор"},
                {RequestTypeEnum.Aviation, "Запрос в Росавиацию"},
                {RequestTypeEnum.BKI, "Запрос в БКИ"},
                {RequestTypeEnum.NSIS, "Запрос в АО \"НСИС\""},
                {RequestTypeEnum.UVM, "Запрос в УВМ"},
                {RequestTypeEnum.Depositary, "Запрос депозитарию"},
                {RequestTypeEnum.SecuritiesRegistrar, "Запрос регистратору ценных бумаг"},
                {RequestTypeEnum.SFR, "Запрос в СФР"},
                {RequestTypeEnum.CKKI, "Запрос в ЦККИ через БКИ"},
                {RequestTypeEnum.Regardie, "Запрос по оружию в Росгвардию"},
            };
    }
}
