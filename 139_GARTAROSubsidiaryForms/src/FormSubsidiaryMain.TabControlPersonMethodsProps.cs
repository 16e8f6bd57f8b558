using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Forms.Helpers;
using GARTARO.Subsidiary.Forms.Models;
using Interop.Datamart;
using Interop.Mimelio.MimelioClient;
using Interop.Mimelio.Subsidiary;
using Interop.Mimelio.Subsidiary.Model;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Model;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Вкладка "КДЛ"
    /// </summary>
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Ищет физ.лиц по ИНН
        /// </summary>
        /// <param name="inn"></param>
        /// <returns></returns>
        public string FindPhysicalContactsByInn(string inn)
        {
            try
            {
                var physicalContacts = _controlPersonBO.FindPhysicalContactsByInn(inn);

                return JsonConvert.SerializeObject(physicalContacts);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при поиске физических лиц по ИНН", ex);

                // Failed searches return an empty JSON array, so the page cannot tell an error
                // from no matches.
                return JsonConvert.SerializeObject(new ContactInfo[] { });
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Ищет юл.лиц по ИНН
        /// </summary>
        /// <param name="inn"></param>
        /// <returns></returns>
        public string FindOrganizationsByInn(string inn)
        {
            try
            {
                var physicalContacts = _controlPersonBO.FindOrganizationsByInn(inn);

                return JsonConvert.SerializeObject(physicalContacts);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при поиске юридических лиц по ИНН", ex);

                return JsonConvert.SerializeObject(new ContactInfo[] { });
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Ищет физ.лиц по ФИО
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public string FindPhysicalContactsByName(string name)
        {
            try
            {
                var physicalContacts = _controlPersonBO.FindPhysicalContactsByName(name);

                return JsonConvert.SerializeObject(physicalContacts);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при поиске физических лиц по ФИО", ex);

                return JsonConvert.SerializeObject(new ContactInfo[] { });
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Ищет юл.лиц по названию
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public string FindOrganizationByName(string name)
        {
            try
            {
                var physicalContacts = _controlPersonBO.FindOrganizationByName(name);

                return JsonConvert.SerializeObject(physicalContacts);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при поиске организаций по названию", ex);

                return JsonConvert.SerializeObject(new ContactInfo[] { });
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает КДЛ по id контрагента
        /// </summary>
        /// <param name="contactId"></param>
        /// <returns></returns>
        public string GetControlPersonByContactId(string contactId)
        {
            // An invalid Guid string throws here, before the try, so the page gets the exception.
            Guid contactIdGuid = new Guid(contactId);

            try
            {
                var controlPerson = _controlPersonBO.GetControlPersonByContactId(contactIdGuid);

                return JsonConvert.SerializeObject(controlPerson);
            }
            catch(Exception ex)
            {
                Alert.Error("Произошла ошибка при получении КДЛ по контрагенту", ex);

                return JsonConvert.SerializeObject(null);
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает КДЛ по инн
        /// </summary>
        /// <param name="inn"></param>
        /// <returns></returns>
        public string GetControlPersonsByInn(string inn)
        {
            try
            {
                var controlPersons = _controlPersonBO.GetControlPersonsByInn(inn);

                return JsonConvert.SerializeObject(controlPersons);
            }
            catch(Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка КДЛ по ИНН", ex);

                return JsonConvert.SerializeObject(null);
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, существует ли контрагент по его ИНН
        /// </summary>
        /// <param name="inn"></param>
        /// <returns></returns>
        public string ExistsContactsByInn(string inn)
        {
            try
            {
                bool exists = _controlPersonBO.HasContactsByInn(inn);
                
                return JsonConvert.SerializeObject(exists);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении сведений, существует ли контрагент по указанному ИНН", ex);

                // A lookup failure answers false, which reads the same as "no contact with this
                // INN".
                return JsonConvert.SerializeObject(false);
            }
        }
        
        /// <summary>
        /// Метод, вызываемый из браузера. Загружает форму загрузки данных через файл
        /// </summary>
        public string GetImportedControlPersons()
        {
            var info = new ImportedControlPersonsInfo();

            // Defaults describe "nothing found"; they remain if the OGRN is empty or no person
            // survives filtering.
            info.Result = false;
            info.ErrorReason = "Информация о КДЛ не обнаружена";
            info.ControlPersons = new List<ControlPerson>();

            string ogrn = _managerProcedureBO.GetDebtorOgrn();
            if (!string.IsNullOrEmpty(ogrn))
            {
                IEnumerable<MimelioControlPerson> mimelioPersons = new MimelioControlPerson[0];

                try
                {
                    var token = _subsidiaryBridge.GetLicenseToken();
                    var api = new SubsidiaryAPI(Settings.Instance.ALinkAnalytics, token);
                    // On a service error mimelioPersons stays empty and ErrorReason keeps the
                    // exception message.
                    mimelioPersons = api.SearchControlPersons(ogrn);
                }
                catch (Exception ex)
                {
                    _log.Error(ex.Message, ex);

                    info.Result = false;
                    info.ErrorReason = ex.Message;
                }

                // Managers are removed before the emptiness test, so a list of managers only
                // leaves the default "not found" reason.
                mimelioPersons = GetMimelioPersonsWithoutManagers(mimelioPersons);
                
                /* найдены лица*/
                if (mimelioPersons.Count() > 0)
                {
                    mimelioPersons = GetMimelioPersonsNotInControlPersons(mimelioPersons);

                    if(mimelioPersons.Count() > 0)
                    {
                        info.Result = true;
                        info.ControlPersons = GetControlPersonsFromMimelioPersons(mimelioPersons);
                        info.ErrorReason = string.Empty;
                        // The statistic is sent only when at least one new person is returned.
                        _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.ImportControlPerson);
                    }
                    else
                    {
                        info.Result = false;
                        info.ErrorReason = "Все обнаруженные лица были внесены в список ранее";
                    }
                }
            }

            return JsonConvert.SerializeObject(info);
        }

        /// <summary>
        /// GetImportedControlPersons: Удаление из списка КДЛ арбитражных управляющих
        /// </summary>
        /// <param name="mimelioPersons"></param>
        /// <returns></returns>
        private IEnumerable<MimelioControlPerson> GetMimelioPersonsWithoutManagers(IEnumerable<MimelioControlPerson> mimelioPersons)
        {
            var excptPositions = new string[]
                {
                    "арбитражный управляющий",
                    "конкурсный управляющий",
                    "временный управляющий",
                    "внешний управляющий",
                    "финансовый управляющий"
                };

            var filteredPersons = new List<MimelioControlPerson>();

            var mng = _managerProcedureBO.GetManagerInfo();

            foreach (var cp in mimelioPersons)
            {
                // есть вероятность что управляющий будет указан в списке КДЛ. 
                // Такой случай нуждается в проверке
                if(cp.Lastname.ToLower() == mng.Lastname.ToLower() &&
                   cp.Firstname.ToLower() == mng.Firstname.ToLower() &&
                   cp.Middlename.ToLower() == mng.Middlename.ToLower() &&
                   cp.Inn == mng.Inn)
                {
                    continue;
                }

                // Excluded positions must match one list entry exactly after lower-casing; a
                // position with extra words is kept.
                if(!excptPositions.Contains(cp.WorkPosition.ToLower()))
                {
                    filteredPersons.Add(cp);
                }
            }

            return filteredPersons;
        }

        /// <summary>
        /// Получение лиц, которых ещё нет в таблице КДЛ
        /// </summary>
        /// <param name="mimelioPersons"></param>
        /// <returns></returns>
        private IEnumerable<MimelioControlPerson> GetMimelioPersonsNotInControlPersons(IEnumerable<MimelioControlPerson> mimelioPersons)
        {
            var mimelioPersonsNotAdded = new List<MimelioControlPerson>();

            // Existing persons are read once and every candidate is checked against that same
            // snapshot, so duplicates inside the imported list are not filtered against each
            // other.
            var existingCps = _controlPersonBO.GetAllControlPersonsShort();

            foreach(var pCp in mimelioPersons)
            {
                var pInn = pCp.Inn;
                var pOgrn = pCp.Ogrn;
                var pName = pCp.FullName.ToLower();

                // A candidate is kept only if it passes the INN check, the OGRN check and the name
                // check for its kind.
                if (!_controlPersonCheck.CanAddControlPersonByInn(pInn, existingCps))
                {
                    continue;
                }

                if (!_controlPersonCheck.CanAddControlPersonByOgrn(pOgrn, existingCps))
                {
                    continue;
                }

                if (pCp.IsPhysical)
                {
                    if (!_controlPersonCheck.CanAddControlPersonByPhysicalName(pName, existingCps))
                    {
                        continue;
                    }
                }
                else
                {
                    if (!_controlPersonCheck.CanAddControlPersonByOrganizationName(pName, existingCps))
                    {
                        continue;
                    }
                }

                // если всё в порядке, то добавляем в список на добавление
                mimelioPersonsNotAdded.Add(pCp);
            }
            
            return mimelioPersonsNotAdded;
        }

        /// <summary>
        /// Преобразование объектов из Пробили в объекты КДЛ
        /// </summary>
        /// <param name="mimelioPersons"></param>
        /// <returns></returns>
        private IList<ControlPerson> GetControlPersonsFromMimelioPersons(IEnumerable<MimelioControlPerson> mimelioPersons)
        {
            IList<ControlPerson> controlPersons = new List<ControlPerson>();
            foreach (var cpMimelio in mimelioPersons)
            {
                var cPerson = new ControlPerson();
                cPerson.ControlType = cpMimelio.WorkPosition;
                cPerson.StartControlDate = cpMimelio.StartControlDate;

                /* 1. Добавление контакта через ИНН*/
                if (!string.IsNullOrEmpty(cpMimelio.Inn))
                {
                    var cpMimelioInn = cpMimelio.Inn;
                    var contacts = _controlPersonBO.GetContactsByInn(cpMimelioInn);
                    if (contacts.Count() > 0)
                    {
                        var c = _controlPersonCheck.GetContactInfoForMergeByName(cpMimelio.FullName, contacts);
                        if (c != null)
                        {
                            cPerson.Contact = c;
                            controlPersons.Add(cPerson);
                            continue;
                        }
                    }
                }

                /* 2. Добавление контакта через ОГРН*/
                if (!string.IsNullOrEmpty(cpMimelio.Ogrn))
                {
                    string cpMimelioOgrn = cpMimelio.Ogrn;
                    // The OGRN value is passed to GetContactsByInn.
                    var contacts = _controlPersonBO.GetContactsByInn(cpMimelioOgrn);
                    if (contacts.Count() > 0)
                    {
                        var c = _controlPersonCheck.GetContactInfoForMergeByName(cpMimelio.FullName, contacts);
                        if (c != null)
                        {
                            cPerson.Contact = c;
                            controlPersons.Add(cPerson);
                            continue;
                        }
                    }
                }

                // 3. Добавление контакта по имени
                ContactInfo contactFoundByName = null;
                if (cpMimelio.IsPhysical)
                {
                    contactFoundByName = _controlPersonCheck.GetContactInfoForMergeByPhysicalName(cpMimelio.FullName);
                }
                else
                {
                    contactFoundByName = _controlPersonCheck.GetContactInfoForMergeByOrganizationName(cpMimelio.FullName);
                }

                if (contactFoundByName != null)
                {
                    cPerson.Contact = contactFoundByName;
                    controlPersons.Add(cPerson);
                    continue;
                }

                // объект единственный, который будет добавлен новым КДЛ и Контрагентом    
                ContactInfo cInfo = new ContactInfo
                {
                    Lastname = cpMimelio.Lastname,
                    Firstname = cpMimelio.Firstname,
                    Middlename = cpMimelio.Middlename,
                    Inn = cpMimelio.Inn,
                    Ogrn = cpMimelio.Ogrn,
                    IsPhysical = cpMimelio.IsPhysical
                };
                cPerson.Contact = cInfo;
                controlPersons.Add(cPerson);
            }

            return controlPersons;
        }
        
        /// <summary>
        /// Поиск контрагента по его id
        /// </summary>
        /// <param name="contactId"></param>
        /// <returns></returns>
        public bool CanAddControlPersonByContactId(string contactId)
        {
            // An empty id means no contact is chosen yet, so adding is allowed.
            if (string.IsNullOrEmpty(contactId)) return true;

            try
            {
                var contactIdGuid = new Guid(contactId);
                return CanAddControlPersonByContactId(contactIdGuid);
            }
            catch (FormatException)
            {
                // A malformed id is refused rather than thrown to the page.
                return false;
            }
        }

        /// <summary>
        /// Поиск контрагента по его id
        /// </summary>
        /// <param name="contactId"></param>
        /// <returns></returns>
        public bool CanAddControlPersonByContactId(Guid contactId)
        {
            return _controlPersonCheck.CanAddControlPersonByContactId(contactId);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить КДЛ по его ИНН
        /// </summary>
        /// <param name="inn"></param>
        public bool CanAddControlPersonByInn(string inn)
        {
            return _controlPersonCheck.CanAddControlPersonByInn(inn);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить КДЛ по его ОГРН
        /// </summary>
        /// <param name="ogrn"></param>
        public bool CanAddControlPersonByOgrn(string ogrn)
        {
            return _controlPersonCheck.CanAddControlPersonByOgrn(ogrn);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить КДЛ по его ФИО
        /// </summary>
        public bool CanAddControlPersonByPhysicalName(string name)
        {
            return _controlPersonCheck.CanAddControlPersonByPhysicalName(name);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить КДЛ по его названию
        /// </summary>
        public bool CanAddControlPersonByOrganizationName(string name)
        {
            return _controlPersonCheck.CanAddControlPersonByOrganizationName(name);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить контрагента по его ИНН
        /// </summary>
        /// <param name="inn"></param>
        public bool CanAddContactByInn(string inn)
        {
            return _controlPersonCheck.CanAddContactByInn(inn);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить контрагента по его ОГРН
        /// </summary>
        /// <param name="ogrn"></param>
        public bool CanAddContactByOgrn(string ogrn)
        {
            return _controlPersonCheck.CanAddContactByOgrn(ogrn);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить контрагента по его ФИО
        /// </summary>
        public bool CanAddContactByPhysicalName(string name)
        {
            // The contact name checks call the CanAddContacts... methods of the checker, separate
            // from the control-person checks.
            return _controlPersonCheck.CanAddContactsByPhysicalName(name);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет, можнно ли добавить контрагента по его названию
        /// </summary>
        public bool CanAddContactByOrganizationName(string name)
        {
            return _controlPersonCheck.CanAddContactsByOrganizationName(name);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Выводит данные по КДЛ, если он есть в списке, по ИНН
        /// </summary>
        /// <param name="inn"></param>
        /// <returns></returns>
        public string GetContactInfoForMergeByInn(string inn)
        {
            var cInfo = _controlPersonCheck.GetContactInfoForMergeByInn(inn);
            return JsonConvert.SerializeObject(cInfo);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Выводит данные по КДЛ, если он есть в списке, по ОГРН
        /// </summary>
        /// <param name="ogrn"></param>
        /// <returns></returns>
        public string GetContactInfoForMergeByOgrn(string ogrn)
        {
            var cInfo = _controlPersonCheck.GetContactInfoForMergeByOgrn(ogrn);
            return JsonConvert.SerializeObject(cInfo);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Выводит данные по КДЛ физическому лицу, если он есть в списке, по ФИО
        /// </summary>
        public string GetContactInfoForMergeByPhysicalName(string name)
        {
            var cInfo = _controlPersonCheck.GetContactInfoForMergeByPhysicalName(name);
            return JsonConvert.SerializeObject(cInfo);
        }


        /// <summary>
        /// Метод, вызываемый из браузера. Выводит данные по КДЛ юридическому лицу, если он есть в списке, по названию
        /// </summary>
        public string GetContactInfoForMergeByOrganizationName(string name)
        {
            var cInfo = _controlPersonCheck.GetContactInfoForMergeByOrganizationName(name);
            return JsonConvert.SerializeObject(cInfo);
        }
        
        /// <summary>
        /// Метод, вызываемый из браузера. Выводит список из организаций, которуя работают по указанному ОГРН/ОГРНИП.
        /// Для ОГРНИП выводется один результат
        /// </summary>
        public string GetContactsByOgrn(string ogrn)
        {
            try
            {
                var result = _controlPersonBO.GetContactsByOgrn(ogrn);

                return JsonConvert.SerializeObject(result);
            }
            catch(Exception ex)
            {
                _log.Error("Произошла ошибка при поиске контрагентов по ОГРН", ex);

                // On error a literal empty JSON array is returned.
                return "[]";
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Выводит список из КДЛ организаций, которуя работают по указанному ОГРН/ОГРНИП.
        /// Для ОГРНИП выводется один результат
        /// </summary>
        public string GetControlPersonsByOgrn(string ogrn)
        {
            try
            {
                var result = _controlPersonBO.GetControlPersonsByOgrn(ogrn);

                return JsonConvert.SerializeObject(result);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при поиске КДЛ по ОГРН", ex);

                return "[]";
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Получает данные адреса из Пробили
        /// </summary>
        /// <param name="fullAddress"></param>
        /// <returns></returns>
        public string GetContactAddress(string fullAddress)
        {
            if (string.IsNullOrEmpty(fullAddress))
            {
                // Empty input and a missing token both yield an empty address object, whereas
                // service failures below yield null.
                return JsonConvert.SerializeObject(new ContactAddress());
            }

            var token = string.Empty;
            try
            {
                token = _subsidiaryBridge.GetLicenseToken();
            }
            catch (Exception)
            {
                return JsonConvert.SerializeObject(new ContactAddress());
            }

            try
            {
                var adreq = new MimelioAddressRequest(Settings.Instance.ALinkAnalytics, token, null);
                var mimelioAddress = adreq.RequestAddressModel(fullAddress);
                if (!string.IsNullOrEmpty(mimelioAddress.FullAddress))
                {
                    var address = new ContactAddress();
                    address.PostIndex = mimelioAddress.PostIndex;
                    address.Region = mimelioAddress.Region;
                    address.City = mimelioAddress.City;
                    address.AAddress = mimelioAddress.GetAAddress();

                    address.RegionId = GetRegionId(address.Region);

                    if (address.RegionId.HasValue)
                    {
                        var regions = _subsidiaryBridge.GetRegions();
                        // The indexer throws if the id is missing from the dictionary; that lands
                        // in the catch and the whole result becomes null.
                        string regWithType = regions[address.RegionId.Value.ToString()];

                        //Название региона возвращаем к виду, в котором он был отдан 
                        //api пробили.ру, чтобы Пробили корректно отображал название этого региона.
                        address.Region = regWithType;

                        string rCity = GetRegionWithoutDescription(address.City);
                        string rRegion = GetRegionWithoutDescription(address.Region);
                        //Если город равен региону, тогда обнуляем название города.
                        if (rCity == rRegion)
                        {
                            address.City = string.Empty;
                        }
                    }

                    return JsonConvert.SerializeObject(address);
                }

                return null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Получает идентификатор региона по его имени
        /// </summary>
        private int? GetRegionId(string regionName)
        {
            string rName = GetRegionWithoutDescription(regionName);

            var regions = _subsidiaryBridge.GetRegions();
            string rId = null;

            // The first region whose reduced name equals the reduced input wins.
            foreach (var kv in regions)
            {
                string regWithoutType = GetRegionWithoutDescription(kv.Value);
                if (rName == regWithoutType)
                {
                    rId = kv.Key;
                    break;
                }
            }

            int intRId = 0;
            // Keys that are not integers are treated as no match.
            if (!string.IsNullOrEmpty(rId) && int.TryParse(rId, out intRId))
            {
                return intRId;
            }

            return null;
        }

        /// <summary>
        /// Возвращает имя региона без дополнительного текста, например "г. Москва" вернёт "Москва"
        /// </summary>
        private string GetRegionWithoutDescription(string regionName)
        {
            // Removes type words such as "респ.", "обл.", "край", "г." anywhere in the name, e.g.
            // "Тверская обл." becomes "Тверская".
            string pattern = @"(\s?республика\s?|\s?респ\.?\s?|\s(автономная\s)?область|\sобл\.?" +
                                "|\\sа\\.обл\\.|область\\s|обл\\.\\s" +
                                "|\\sавтономный округ|\\sа\\.окр\\." +
                                "|\\sкрай|\\sкр.|город\\s|гор\\.\\s|г\\.?\\s|г\\.ф\\.з\\.\\s)";

            return Regex.Replace(regionName, pattern, string.Empty);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Фиксирует добавление адреса контрагента
        /// </summary>
        public void OnControlPersonAddressChange()
        {
            _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.FormSubsidiaryControlPersonAddressSaved);
        }

    }
}
