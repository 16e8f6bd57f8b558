/*
 * Flat carrier for one bank statement reply. Write-only properties, named after source columns,
 * route each incoming value into the nested АУ, Должник and Период objects or into the statement
 * text, so a flat record can fill the structured fields.
 */
namespace valvinia.rmyf.bextract.@get
{
    using System.Text;

    /// <summary>
    /// Официальный помощник формирования данных ответа для ответа
    /// </summary>
    public class Response // data
    {
        public string id_BExtract; // id "опознавательной" выписки, по которой получили ответ
        public string id;
        public string Номер_счёта;
        public string Сохранено;
        public string Изменено;

        public string Обновлено;
        public string Запрошено;
        public string Получено;
        public string Завершено;
        public string Учёт_начат;
        public string Учтено;
        public string Ошибка;

        public brilevan.АУ АУ = new(); // КА создавшего выписку
        public brilevan.Должник Должник = new();
        public bextract.store.Req.Период Период = new();
        public string Содержимое_выписки;

        public string m_LastName { set => АУ.Фамилия = value; }
        public string m_FirstName { set => АУ.Имя = value; }
        public string m_MiddleName { set => АУ.Отчество = value; }
        public string m_INN { set => АУ.ИНН = value; }
        public string d_LastName { set => Должник.Фамилия = value; }
        public string d_FirstName { set => Должник.Имя = value; }
        public string d_MiddleName { set => Должник.Отчество = value; }
        public string d_INN { set => Должник.ИНН = value; }

        public string DateStart { set => Период.с_даты = value; }
        public string DateFinish { set => Период.по_дату = value; }
        /// <summary>
        /// Both Body_bytes, decoded as UTF-8, and Body write Содержимое_выписки. A null value is
        /// ignored, so the last non-null one set wins.
        /// </summary>
        public byte[] Body_bytes { set { if (null != value) Содержимое_выписки = Encoding.UTF8.GetString(value); } }
        public string Body { set { if (null != value) Содержимое_выписки = value; } }
    }
}
