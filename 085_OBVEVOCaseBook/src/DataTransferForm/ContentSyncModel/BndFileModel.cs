/*
 * Plain data classes with settable properties describing a linked file of one procedure: its
 * id_MProcedure, Тип_процедуры and Размер_связанного_файла, plus nested objects for the Должник's
 * identifiers, the АУ's name, ИНН and Номер_на_ЕФРСБ, an Объект_конкурсной_массы and the
 * Подготовлено_оператором data. No serialization attributes are set, so XmlSerializer would take
 * element names straight from these property names.
 */
using System;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DataTransferForm.ContentSyncModel
{
    public class BndFileModel
    {
        public int id_MProcedure { get; set; }

        public string Тип_процедуры { get; set; }

        public long Размер_связанного_файла { get; set; }

        public Должник Должник { get; set; }

        public АУ АУ { get; set; }

        public Объект_конкурсной_массы Объект_конкурсной_массы { get; set; }

        public Подготовлено_оператором Подготовлено_оператором { get; set; }
    }

    public class АУ
    {
        public string Имя { get; set; }

        public string Отчество { get; set; }

        public string Фамилия { get; set; }

        public string Номер_на_ЕФРСБ { get; set; }

        public string ИНН { get; set; }
    }

    public class Должник
    {
        public string Наименование { get; set; }

        public string ИНН { get; set; }

        public string ОГРН { get; set; }

        public string СНИЛС { get; set; }
    }

    public class Объект_конкурсной_массы
    {
        /// <summary>
        /// Both Guid properties hold Guid.Empty until they are assigned.
        /// </summary>
        public Guid ID_Объекта { get; set; }

        public Guid Идентификатор_Задолженности { get; set; }

        public string Номер { get; set; }

        public string Наименование { get; set; }
    }

    public class Подготовлено_оператором
    {
        public string yandexDisk { get; set; } 

        public string contractNumber { get; set; } 

        public string userCategory { get; set; } 

        public long id_Contract { get; set; }
    }
}
