using GARTARO.Subsidiary.Data;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Common;
using System;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Управление вкладкой "КДЛ"
    /// </summary>
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Добавляет нового КДЛ. Сначала выполняет операцию с БД, потом ставит на грид
        /// </summary>
        /// <param name="controlPerson"></param>
        public void AddControlPerson(string controlPerson)
        {
            // Deserialization happens outside the try, so malformed JSON throws to the page rather
            // than showing the alert.
            var cpToSave = JsonConvert.DeserializeObject<ControlPerson>(controlPerson);

            try
            {
                _controlPersonBO.AddControlPerson(cpToSave);
                // Runs only after the control person was saved; if it fails the person stays saved
                // and the statistic is not sent.
                _deptorContactsBO.AddDeptorContacts(cpToSave.Contact.ContactId);
                _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.AddControlPerson);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при добавлении КДЛ", ex);
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Добавляет контрагента
        /// </summary>
        /// <param name="contactJson"></param>
        /// <returns>guid-id of ContactInfo</returns>
        public string AddContact(string contactJson)
        {
            var contactInfo = JsonConvert.DeserializeObject<ContactInfo>(contactJson);

            try
            {
                var newContactId = _controlPersonBO.AddContact(contactInfo);

                return JsonConvert.SerializeObject(newContactId);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при добавлении контрагента", ex);
                // The page gets null instead of a serialized id when the contact could not be
                // added.
                return null;
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Обновляет данные контрагента
        /// </summary>
        /// <param name="contactJson"></param>
        public void UpdateContact(string contactJson)
        {
            var contactInfo = JsonConvert.DeserializeObject<ContactInfo>(contactJson);

            try
            {
                _controlPersonBO.UpdateContact(contactInfo);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при редактировании контрагента", ex);
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Редактирует КДЛ
        /// </summary>
        /// <param name="controlPersonJson"></param>
        public void EditControlPerson(string controlPersonJson)
        {
            var cp = JsonConvert.DeserializeObject<ControlPerson>(controlPersonJson);

            try
            {
                _controlPersonBO.UpdateControlPerson(cp);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при редактировании КДЛ", ex);
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Удаляет КДЛ
        /// </summary>
        /// <param name="controlPersonIdStr"></param>
        public void DeleteControlPerson(string controlPersonIdStr)
        {
            int cpId = 0;
            // A non-numeric id only shows a warning; nothing is deleted.
            if( int.TryParse(controlPersonIdStr, out cpId))
            {
                _controlPersonBO.DeleteControlPerson(cpId);
            }
            else
            {
                // Owner is null, so the warning is not tied to this form.
                Alert.Warning(null, "Не задан идентификатор КДЛ");
            }
        }
    }
}
