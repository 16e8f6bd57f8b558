using Newtonsoft.Json;
using OBVEVO.Common;
using System;

namespace GARTARO.Subsidiary.Forms
{
    // Методы, вызываемые из браузера. Они возвращают информацию по КДЛ, Выявленным нарушениям и Заявлениям 
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает тэг входящей вкладки
        /// </summary>
        /// <returns></returns>
        public string GetSelectedTab()
        {
            // Any tab value without a case falls back to the control-person tab.
            switch (_startTab)
            {
                case Models.SubsidiaryTabs.ControlPerson:
                    return "control-person";
                case Models.SubsidiaryTabs.Violation:
                    return "violation";
                case Models.SubsidiaryTabs.Prosecution:
                    return "prosecution";
                default:
                    return "control-person";
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает данные конкретного КДЛ
        /// </summary>
        /// <param name="controlPersonId"></param>
        /// <returns></returns>
        public string GetControlPersonById(string controlPersonId)
        {
            int cId = 0;
            // A non-numeric id throws back into the page script instead of returning a JSON error.
            if (!int.TryParse(controlPersonId, out cId))
            { 
                throw new ArgumentException("Идентификатор КДЛ должен быть числом");
            }

            var controlPerson = _controlPersonBO.GetControlPersonById(cId);

            return JsonConvert.SerializeObject(controlPerson);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает данные конкретного выявленного нарушения
        /// </summary>
        /// <param name="violationId"></param>
        /// <returns></returns>
        public string GetViolationById(string violationId)
        {
            return _controllerViolation.GetViolationById(violationId);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает данные заявления
        /// </summary>
        /// <param name="prosecutionIdStr"></param>
        /// <returns></returns>
        public string GetProsecutionById(string prosecutionIdStr)
        {
            return _controllerProsecution.GetProsecutionById(prosecutionIdStr);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает данные по конкретному контрагенту
        /// </summary>
        /// <param name="contactIdStr"></param>
        /// <returns></returns>
        public string GetContactById(string contactIdStr)
        {
            // An id that is not a valid Guid throws here, outside the try, so the page sees the
            // exception instead of the JSON null.
            Guid contactId = new Guid(contactIdStr);

            try
            {
                var contactInfo = _controlPersonBO.GetContactById(contactId);

                return JsonConvert.SerializeObject(contactInfo);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении контрагента", ex);

                // Serializing null yields the JSON literal null, which the page receives on any
                // lookup failure.
                return JsonConvert.SerializeObject(null);
            }
        }
    }
}
