using System;
using System.Linq;
using System.Collections.Generic;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using OBVEVO.Common;

namespace GARTARO.Subsidiary.Forms.Helpers
{
    /// <summary>
    /// Duplicate checks before adding a person or company to the control person list, plus lookup
    /// of existing contacts that can be reused.
    /// </summary>
    class ControlPersonCheck
    {
        private readonly ControlPersonBO _controlPersonBO = null;

        public ControlPersonCheck(ControlPersonBO bo)
        {
            _controlPersonBO = bo;
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц физ.лицо по guid контакта.
        /// </summary>
        public bool CanAddControlPersonByContactId(Guid contactId)
        {
            var controlPerson = _controlPersonBO.GetControlPersonByContactId(contactId);
            return (controlPerson == null);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо, физ.лицо или ИП по ИНН.
        /// Так как эта проверка применяется для добавленных ранее в список проверяемых лиц, то
        /// СПИСОК ПРОВЕРЯЕМЫХ ЛИЦ ДОЛЖЕН БЫТЬ ЗАПОЛНЕН ЗАРАНЕЕ.
        /// </summary>
        public bool CanAddControlPersonByInn(string inn)
        {
            // An empty INN never blocks adding, since there is nothing to compare against.
            if (string.IsNullOrEmpty(inn)) return true;

            var list = _controlPersonBO.GetControlPersonsByInn(inn);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо, физ.лицо или ИП по ИНН.
        /// </summary>
        public bool CanAddControlPersonByInn(string inn, IEnumerable<ControlPerson> controlPersons)
        {
            if (string.IsNullOrEmpty(inn)) return true;

            // Exact, case-sensitive comparison; a contact with a null Contact throws here.
            var list = controlPersons.Where(cp => cp.Contact.Inn == inn);
            return (list.Count() == 0);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо по ОГРН.
        /// Так как эта проверка применяется для добавленных ранее в список проверяемых лиц, то
        /// СПИСОК ПРОВЕРЯЕМЫХ ЛИЦ ДОЛЖЕН БЫТЬ ЗАПОЛНЕН ЗАРАНЕЕ.
        /// </summary>
        public bool CanAddControlPersonByOgrn(string ogrn)
        {
            if (string.IsNullOrEmpty(ogrn)) return true;

            var list = _controlPersonBO.GetControlPersonsByOgrn(ogrn);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо по ОГРН.
        /// </summary>
        public bool CanAddControlPersonByOgrn(string ogrn, IEnumerable<ControlPerson> controlPersons)
        {
            if (string.IsNullOrEmpty(ogrn)) return true;

            var list = controlPersons.Where(cp => cp.Contact.Ogrn == ogrn);
            return (list.Count() == 0);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц физ.лицо по ФИО.
        /// Так как эта проверка применяется для добавленных ранее в список проверяемых лиц, то
        /// СПИСОК ПРОВЕРЯЕМЫХ ЛИЦ ДОЛЖЕН БЫТЬ ЗАПОЛНЕН ЗАРАНЕЕ.
        /// </summary>
        public bool CanAddControlPersonByPhysicalName(string name)
        {
            if (string.IsNullOrEmpty(name)) return true;

            var list = _controlPersonBO.GetAllControlPersonsShort();
            // Delegates with the full short list, so the name rule matches the overload that takes
            // a list.
            return CanAddControlPersonByPhysicalName(name, list);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц физ.лицо по ФИО.
        /// </summary>
        public bool CanAddControlPersonByPhysicalName(string name, IEnumerable<ControlPerson> controlPersons)
        {
            if (string.IsNullOrEmpty(name)) return true;

            // Names are compared case-insensitively by lowering both sides; whitespace and word
            // order are not normalized.
            name = name.ToLower();
            // A null list falls back to loading all control persons; only physical contacts are
            // compared, so a company with the same name does not block a person.
            var query = (controlPersons ?? _controlPersonBO.GetAllControlPersonsShort()).Where(p => p.Contact.IsPhysical) ;
            foreach (var p in query)
            {
                string fullname = GetFullName(p.Contact).ToLower();
                if (fullname == name)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо по наименованию.
        /// Так как эта проверка применяется для добавленных ранее в список проверяемых лиц, то
        /// СПИСОК ПРОВЕРЯЕМЫХ ЛИЦ ДОЛЖЕН БЫТЬ ЗАПОЛНЕН ЗАРАНЕЕ.
        /// </summary>
        public bool CanAddControlPersonByOrganizationName(string name)
        {
            if (string.IsNullOrEmpty(name)) return true;

            var list = _controlPersonBO.GetAllControlPersonsShort();
            return CanAddControlPersonByOrganizationName(name, list);
        }

        /// <summary>
        /// Можно ли добавить в список проверяемых лиц юр.лицо по наименованию.
        /// </summary>
        public bool CanAddControlPersonByOrganizationName(string name, IEnumerable<ControlPerson> controlPersons)
        {
            if (string.IsNullOrEmpty(name)) return true;
            name = name.ToLower();            
            // Mirror of the physical-name check, limited to organizations, so a person with the
            // same name does not block a company.
            var query = (controlPersons ?? _controlPersonBO.GetAllControlPersonsShort()).Where(p => !p.Contact.IsPhysical);
            foreach (var p in query)
            {
                string fullname = GetFullName(p.Contact).ToLower();
                if (fullname == name)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Можно ли добавить юр.лицо, физ.лицо или ИП по ИНН.
        /// </summary>
        public bool CanAddContactByInn(string inn)
        {
            // Unlike the control-person checks, this looks at every contact, whether or not it is
            // already on the list.
            if (string.IsNullOrEmpty(inn)) return true;

            var list = _controlPersonBO.GetContactsByInn(inn);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить юр.лицо, физ.лицо или ИП по ИНН.
        /// </summary>
        public bool CanAddContactByInn(string inn, IEnumerable<ContactInfo> contacts)
        {
            if (string.IsNullOrEmpty(inn)) return true;

            var list = contacts.Where(c => c.Inn == inn);
            return (list.Count() == 0);
        }

        /// <summary>
        /// Можно ли добавить юр.лицо по ОГРН.
        /// </summary>
        public bool CanAddContactByOgrn(string ogrn)
        {
            if (string.IsNullOrEmpty(ogrn)) return true;

            var list = _controlPersonBO.GetContactsByOgrn(ogrn);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить юр.лицо по ОГРН.
        /// </summary>
        public bool CanAddContactByOgrn(string ogrn, IEnumerable<ContactInfo> contacts)
        {
            if (string.IsNullOrEmpty(ogrn)) return true;
            var list = contacts.Where(c => c.Ogrn == ogrn);
            return (list.Count() == 0);
        }

        /// <summary>
        /// Можно ли добавить физ.лицо по ФИО.
        /// </summary>
        public bool CanAddContactsByPhysicalName(string name)
        {
            if (string.IsNullOrEmpty(name)) return true;
            // Matching rules for the name are those of FindPhysicalContactsByName, not the
            // lowercase comparison used in this class.
            var list = _controlPersonBO.FindPhysicalContactsByName(name);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить юр.лицо по наименованию.
        /// </summary>
        public bool CanAddContactsByOrganizationName(string name)
        {
            if (string.IsNullOrEmpty(name)) return true;
            var list = _controlPersonBO.FindOrganizationByName(name);
            return (list.Count == 0);
        }

        /// <summary>
        /// Можно ли добавить по ФИО юр.лицо, физ.лицо или ИП.
        /// </summary>
        public bool CanAddContactsByName(string name, IEnumerable<ContactInfo> contacts)
        {
            if (string.IsNullOrEmpty(name)) return true;

            string s = name.ToLower();
            // Contacts of every kind are compared, so a person and a company with the same name
            // collide.
            foreach (var c in contacts)
            {
                string fullname = GetFullName(c).ToLower();
                if (fullname == s) return false;
            }
            return true;
        }

        /// <summary>
        /// Возвращает контакт (только тот, который еще не добавлен в список проверяемых лиц), соответствующий указанному ИНН.
        /// </summary>
        public ContactInfo GetContactInfoForMergeByInn(string inn)
        {
            if (string.IsNullOrEmpty(inn)) return null;
            // A match by INN returns only a contact not yet on the list; if every match is already
            // there, the result is null.
            var list = _controlPersonBO.GetContactsByInn(inn);
            if (list.Count > 0)
            {
                return FindContactNotInControlPerson(list);
            }
            return null;
        }

        /// <summary>
        /// Возвращает контакт (только тот, который еще не добавлен в список проверяемых лиц), соответствующий указанному ОГРН.
        /// </summary>
        public ContactInfo GetContactInfoForMergeByOgrn(string ogrn)
        {
            if (string.IsNullOrEmpty(ogrn)) return null;
            var list = _controlPersonBO.GetContactsByOgrn(ogrn);
            if (list.Count > 0)
            {
                return FindContactNotInControlPerson(list);
            }
            return null;
        }

        /// <summary>
        /// Возвращает контакт (только тот, который еще не добавлен в список проверяемых лиц), соответствующий указанному ФИО физ.лица.
        /// </summary>
        public ContactInfo GetContactInfoForMergeByPhysicalName(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var list = _controlPersonBO.FindPhysicalContactsByName(name);
            if (list.Count > 0)
            {
                return FindContactNotInControlPerson(list);
            }
            return null;
        }

        /// <summary>
        /// Возвращает контакт (только тот, который еще не добавлен в список проверяемых лиц), соответствующий указанному наименованию юр.лица.
        /// </summary>
        public ContactInfo GetContactInfoForMergeByOrganizationName(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var list = _controlPersonBO.FindOrganizationByName(name);
            if (list.Count > 0)
            {
                return FindContactNotInControlPerson(list);
            }
            return null;
        }

        /// <summary>
        /// Возвращает контакт (только тот, который еще не добавлен в список проверяемых лиц), соответствующий указанному ФИО.
        /// </summary>
        public ContactInfo GetContactInfoForMergeByName(string name, IEnumerable<ContactInfo> contacts)
        {
            if (string.IsNullOrEmpty(name)) return null;
            string s = name.ToLower();

            // Collects every contact whose full name matches, so the first one not on the list can
            // be chosen.
            IList<ContactInfo> list = new List<ContactInfo>();

            foreach (var c in contacts)
            {
                string fullname = GetFullName(c).ToLower();
                if (fullname == s)  list.Add(c);
            }


            // An empty match list yields null through the guard in the overload it calls.
            return FindContactNotInControlPerson(list);
        }

        /// <summary>
        /// Возвращает из коллекции контактов контакт, который еще не добавлен в список проверяемых лиц
        /// </summary>
        private ContactInfo FindContactNotInControlPerson(IList<ContactInfo> listOfContacts)
        {
            if (listOfContacts == null || listOfContacts.Count == 0) return null;

            // Loads the whole short list of control persons on each call.
            var controlPersonsList = _controlPersonBO.GetAllControlPersonsShort();

            return FindContactNotInControlPerson(listOfContacts, controlPersonsList);
        }

        /// <summary>
        /// Возвращает из коллекции контактов контакт, который еще не добавлен в список проверяемых лиц
        /// </summary>
        private ContactInfo FindContactNotInControlPerson(IEnumerable<ContactInfo> listOfContacts, IEnumerable<ControlPerson> controlPersons)
        {
            // Returns the first candidate in enumeration order whose ContactId is not used by any
            // control person.
            if (listOfContacts == null || listOfContacts.Count() == 0) return null;

            // Count() enumerates the sequence; a lazy source is enumerated again by the loop
            // below.
            if (controlPersons != null && controlPersons.Count() > 0)
            { 
                foreach (var listItem in listOfContacts)
                {
                    var isContact =
                        controlPersons.FirstOrDefault(p => p.Contact.ContactId == listItem.ContactId);

                    if (isContact == null) return listItem;
                }
            }
            else
            {
                // With no control persons at all, any candidate is free, so the first one is
                // taken.
                return listOfContacts.First();
            }
            // Reached only when every candidate is already on the list.
            return null;
        }

        /// <summary>
        /// Возвращает ФИО физ.лица или наименование юр.лица в указанном объекте ContactInfo.
        /// </summary>
        private string GetFullName(ContactInfo contactInfo)
        {
            // For a person the full name is built from first, middle and last names, e.g. "Ivan",
            // "Petrovich", "Sidorov" become one string through StringUtils.FullName.
            if (contactInfo.IsPhysical)
            {
                string firstname = contactInfo.Firstname;
                string middlename = contactInfo.Middlename;
                string lastname = contactInfo.Lastname;
                return StringUtils.FullName(firstname, middlename, lastname);
            }
            else
            {
                // For an organization the name is kept in Lastname.
                return contactInfo.Lastname;
            }
        }
    }
}
