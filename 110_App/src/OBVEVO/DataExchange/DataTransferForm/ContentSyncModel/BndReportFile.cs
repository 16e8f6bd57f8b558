/*
 * Plain data classes for a linked report file. BndFileModel holds the procedure id, the procedure
 * type and the file size in bytes as a long, and groups nested objects for the debtor, the АУ, an
 * estate object and operator-prepared details. They have no logic; every member is an
 * auto-property with a public getter and setter.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    public class BndFileModel
    {
        public int id_MProcedure { get; set; }
        public string Тип_процедуры { get; set; }
        /// <summary>
        /// A long, so sizes above int range fit.
        /// </summary>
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
        /// The object and its debt are identified by Guid values, while Номер is free text.
        /// </summary>
        public System.Guid ID_Объекта { get; set; }
        public System.Guid Идентификатор_Задолженности { get; set; }
        public string Номер { get; set; }

        public string Наименование { get; set; }
    }

    public class Подготовлено_оператором
    {
        public string yandexDisk { get; set; }
        public string contractNumber { get; set; }
        public string userCategory { get; set; }
        /// <summary>
        /// A long contract id, stored next to the string contractNumber.
        /// </summary>
        public long id_Contract { get; set; }
    }
}
