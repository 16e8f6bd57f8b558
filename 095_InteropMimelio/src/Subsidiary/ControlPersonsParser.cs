/*
 * Turns an EGRUL-style XML extract into a list of control persons. The XML declaration is
 * stripped, and the text is loaded into an XmlDocument. Officers are read from the СведДолжнФЛ
 * nodes and founders from the СвУчредит nodes; only records that pass IsValidPerson are kept. Each
 * list is deduplicated, and the combined list is deduplicated again, with founders placed first.
 * The per-element setters only write the fields whose attributes are present, so a record is built
 * up child by child.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Interop.Mimelio.Subsidiary.Model;

namespace Interop.Mimelio.Subsidiary
{
    /// <summary>
    /// Представляет класс для парсинга информации из ЕГРЮЛ о КДЛ организации.
    /// </summary>
    public class ControlPersonsParser
    {
        /// <summary>
        /// Парсит список КДЛ из выписки по должнику.
        /// </summary>
        /// <param name="xmlText">Xml с выпиской.</param>
        /// <returns>Список КДЛ.</returns>
        public List<MimelioControlPerson> GetControlPersons(string xmlText)
        {
            List<MimelioControlPerson> result = new List<MimelioControlPerson>();
            List<MimelioControlPerson> founders = new List<MimelioControlPerson>();
            List<MimelioControlPerson> persons = new List<MimelioControlPerson>();

            // заменяем строку для удаления ненужных символов - далее при загрузке xml файла
            // вылетает ошибка про ошибочный BOM символ
            xmlText = Regex.Replace(xmlText, "<\\?xml.*?\\?>", string.Empty);

            // The text is re-encoded as UTF-8 bytes only after the declaration is gone, so no
            // declared encoding can disagree with these bytes.
            using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(xmlText)))
            {
                var xmlDocument = new XmlDocument();
                // With no resolver, external DTDs or entities referenced by the text are not
                // fetched.
                xmlDocument.XmlResolver = null;
                // Malformed XML throws XmlException here; nothing in this class catches it, so it
                // reaches the caller.
                xmlDocument.Load(stream);

                persons = this.GetPersonsFromXmlDocument(xmlDocument);
                founders = this.GetFoundersFromXmlDocument(xmlDocument);
            }

            // Founders go first, so when an officer matches a founder, ComparePersons keeps the
            // founder record, whose position is "Учредитель", and drops the officer.
            result.AddRange(founders);
            result.AddRange(persons);
            return this.ComparePersons(result);
        }

        /// <summary>
        /// Получает список КДЛ из Xml-документа.
        /// </summary>
        /// <param name="xmlDocument">Xml-документ с выпиской.</param>
        /// <returns>Список КДЛ.</returns>
        private List<MimelioControlPerson> GetPersonsFromXmlDocument(XmlDocument xmlDocument)
        {
            var result = new List<MimelioControlPerson>();

            // Массив всех КДЛ
            var personNodeList = xmlDocument.SelectNodes("*/СведДолжнФЛ");
            foreach (XmlElement personNode in personNodeList)
            {
                var person = new MimelioControlPerson();

                foreach (XmlElement element in personNode)
                {
                    // Only these three child names are read; other children are ignored. If a name
                    // repeats, the last child of that name wins.
                    switch (element.Name)
                    {
                        case "ГРНДатаПерв":
                            this.SetMimelioControlPersonStartControlDate(element, person);
                            break;

                        case "СвФЛ":
                            this.SetMimelioControlPersonFullname(element, person);
                            break;

                        case "СвДолжн":
                            this.SetMimelioControlPersonWorkPosition(element, person);
                            break;
                    }
                }

                // Records that fail validation are dropped silently.
                if (this.IsValidPerson(person))
                {
                    result.Add(person);
                }
            }

            return this.ComparePersons(result);
        }

        /// <summary>
        /// Получает список учредителей из Xml-документа.
        /// </summary>
        /// <param name="xmlDocument">Xml-документ с выпиской.</param>
        /// <returns>Список КДЛ.</returns>
        private List<MimelioControlPerson> GetFoundersFromXmlDocument(XmlDocument xmlDocument)
        {
            var result = new List<MimelioControlPerson>();

            // Массив всех КДЛ
            var personNodeList = xmlDocument.SelectNodes("*/СвУчредит/УчрФЛ|*/СвУчредит/УчрЮЛРос");
            // The union returns physical-person and Russian legal-entity founders together, in
            // document order.
            foreach (XmlElement personNode in personNodeList)
            {
                var person = new MimelioControlPerson();

                foreach (XmlElement element in personNode.ChildNodes)
                {
                    switch (element.Name)
                    {
                        case "ГРНДатаПерв":
                            this.SetMimelioControlPersonStartControlDate(element, person);
                            break;

                        case "СвФЛ":
                            this.SetMimelioControlPersonFullname(element, person);
                            break;

                        case "НаимИННЮЛ":
                            this.SetMimelioControlPersonLegalEntity(element, person);
                            break;
                    }
                }

                // Every founder gets this fixed position, whatever its children hold.
                person.WorkPosition = "Учредитель";
                if (this.IsValidPerson(person))
                {
                    result.Add(person);
                }
            }

            return this.ComparePersons(result);
        }

        /// <summary>
        /// Создаёт список без дублирующихся записей.
        /// </summary>
        private List<MimelioControlPerson> ComparePersons(List<MimelioControlPerson> persons)
        {
            var distinctPersons = new List<MimelioControlPerson>();

            // This is a linear search over the kept records, so a list of n records costs up to n²
            // comparisons, and the first occurrence is the one kept.
            foreach (var person1 in persons)
            {
                // A kept person with the same INN and the same full name. Two null INNs count as
                // equal.
                var existsPerson = distinctPersons.FirstOrDefault(person2 => person1.Inn == person2.Inn && MimelioControlPerson.EqualByFullname(person1, person2));

                // A record is added only when no kept record matches it. For example, A and B with
                // INN X and equal full names keep only A. Records with null INNs are still
                // compared by name.
                if (existsPerson == null || !MimelioControlPerson.EqualByFullname(person1, existsPerson))
                {
                    distinctPersons.Add(person1);
                }
            }

            return distinctPersons;
        }

        /// <summary>
        /// Проверяет валидность КДЛ.
        /// </summary>
        private bool IsValidPerson(MimelioControlPerson person)
        {
            var isValid = true;

            // For legal entities, Lastname holds the full entity name, so it is required for both
            // kinds of person.
            if (string.IsNullOrEmpty(person.Lastname))
            {
                isValid = false;
            }

            // Only physical persons need a first name.
            if (person.IsPhysical && string.IsNullOrEmpty(person.Firstname))
            {
                isValid = false;
            }

            // The date stays DateTime.MinValue when there is no ГРНДатаПерв child or its date
            // fails to parse, which drops the record.
            if (person.StartControlDate == DateTime.MinValue)
            {
                isValid = false;
            }

            return isValid;
        }

        /// <summary>
        /// Устанавливает поля имени и ИНН КДЛ-юр. лица из выписки ЕГРЮЛ.
        /// </summary>
        private void SetMimelioControlPersonLegalEntity(XmlElement element, MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            // A missing attribute leaves the field with its earlier value.
            if (element.Attributes["НаимЮЛПолн"] != null)
            {
                person.Lastname = element.Attributes["НаимЮЛПолн"].Value;
            }

            if (element.Attributes["ИНН"] != null)
            {
                person.Inn = element.Attributes["ИНН"].Value;
            }

            if (element.Attributes["ОГРН"] != null)
            {
                person.Ogrn = element.Attributes["ОГРН"].Value;
            }

            // This marks the record as a legal entity, which relaxes the first-name check in
            // IsValidPerson.
            person.IsPhysical = false;
        }

        /// <summary>
        /// Устанавливает поля ФИО и ИНН КДЛ-физ. лица из выписки ЕГРЮЛ.
        /// </summary>
        private void SetMimelioControlPersonFullname(XmlElement element, MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes["Фамилия"] != null)
            {
                person.Lastname = element.Attributes["Фамилия"].Value;
            }

            if (element.Attributes["Имя"] != null)
            {
                person.Firstname = element.Attributes["Имя"].Value;
            }

            if (element.Attributes["Отчество"] != null)
            {
                person.Middlename = element.Attributes["Отчество"].Value;
            }

            // The personal INN attribute is ИННФЛ. The legal-entity setter reads ИНН instead.
            if (element.Attributes["ИННФЛ"] != null)
            {
                person.Inn = element.Attributes["ИННФЛ"].Value;
            }

            // This marks the record as physical, so IsValidPerson also requires a first name.
            person.IsPhysical = true;
        }

        /// <summary>
        /// Устанавливает поле должности КДЛ из выписки ЕГРЮЛ.
        /// </summary>
        private void SetMimelioControlPersonWorkPosition(XmlElement element, MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            if (element.Attributes["НаимДолжн"] != null)
            {
                person.WorkPosition = element.Attributes["НаимДолжн"].Value;
            }
        }

        /// <summary>
        /// Устанавливает дату регистрации КДЛ из выписки ЕГРЮЛ.
        /// </summary>
        private void SetMimelioControlPersonStartControlDate(XmlElement element, MimelioControlPerson person)
        {
            if (element.Attributes == null)
            {
                return;
            }

            // Without ДатаЗаписи, the start date stays unset and the record will fail validation.
            if (element.Attributes["ДатаЗаписи"] == null)
            {
                return;
            }

            var culture = CultureInfo.InvariantCulture;
            var styles = DateTimeStyles.AssumeLocal;

            string input = element.Attributes["ДатаЗаписи"].Value;
            DateTime result = default(DateTime);
            // Only the exact form yyyy-MM-dd parses, in the invariant culture, with the result
            // marked as local time. For example, "2015-03-04" gives 4 March 2015, while
            // "04.03.2015" fails and leaves the date at MinValue.
            if (DateTime.TryParseExact(input, "yyyy-MM-dd", culture, styles, out result))
            {
                person.StartControlDate = result;
            }
        }
    }
}
