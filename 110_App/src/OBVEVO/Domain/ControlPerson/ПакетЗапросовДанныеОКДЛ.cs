using System.Collections.Generic;

namespace OBVEVO.Domain.ControlPerson
{

    /// <summary>
    /// "Ведомость дополнительных сведений к КДЛ"
    /// </summary>
    public class ПакетЗапросовДанныеОКДЛ
    {
        /// <summary>
        /// Идентификатор АУ в базе бюро
        /// </summary>
        public int id { get; set; }

        /// <summary>
        /// Фамилия
        /// </summary>
        public string фамилия { get; set; }

        /// <summary>
        /// Имя
        /// </summary>
        public string имя { get; set; }

        /// <summary>
        /// Отчество
        /// </summary>
        public string отчество { get; set; }

        /// <summary>
        /// Полное ФИО
        /// </summary>
        public string полноеИмя { get; set; }

        /// <summary>
        /// Фамилия И.О. (Родительный падеж)
        /// </summary>
        public string сокрИмяРодПадеж { get; set; }

        /// <summary>
        /// Фамилия И.О. (Дательный падеж)
        /// </summary>
        public string сокрИмяДатПадеж { get; set; }

        /// <summary>
        /// Фамилия И.О.
        /// </summary>
        public string сокрИмя { get; set; }

        /// <summary>
        /// Дата начала контроля
        /// </summary>
        public string датаНачалаКонтроля { get; set; }

        /// <summary>
        /// Дата окончания контроля
        /// </summary>
        public string датаОкончанияКонтроля { get; set; }
        /// <summary>
        /// Это физ. лицо.
        /// false: АУ юр. лицо.
        /// true: АУ физ. лицо.
        /// </summary>
        public bool физЛицо { get; set; }

        /// <summary>
        /// Дата рождения
        /// </summary>
        public string датаРождения { get; set; }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        public string паспортСерия { get; set; }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        public string паспортНомер { get; set; }

        /// <summary>
        /// Кем выдан
        /// </summary>
        public string паспортВыдан { get; set; }

        /// <summary>
        /// Дата выдачи паспорта
        /// </summary>
        public string паспортДатаВыдачи { get; set; }

        /// <summary>
        /// Вид контроля.
        /// - Предварительное управление
        /// - Управление.
        /// </summary>
        public string видКонтроля { get; set; }

        /// <summary>
        /// Вид контроля. Творительный падеж.
        /// Предварительным управлением.
        /// Управлением
        /// </summary>
        public string видКонтроляТворитПадеж { get; set; }

        /// <summary>
        /// ИНН АУ
        /// </summary>
        public string инн { get; set; }

        /// <summary>
        /// Страховой номер индивидуального лицевого счета
        /// </summary>
        public string снилс { get; set; }

        /// <summary>
        /// ОГРН АУ
        /// </summary>
        public string огрн { get; set; }
        
        /// <summary>
        /// Пол
        /// </summary>
        public bool пол { get; set; }

        /// <summary>
        /// Почтовый адрес АУ
        /// </summary>
        public ПакетЗапросовАдресКДЛ адрес { get; set; }

        /// <summary>
        /// Адрес для почтовых уведомлений
        /// </summary>
        public ПакетЗапросовАдресКДЛ адресПочтовыхУведомлений { get; set; }

        /// <summary>
        /// Список видов контроля. Периоды и типы
        /// </summary>
        public IEnumerable<ПакетЗапросовСвВидКонтроля> списокВидовКонтроля { get; set; }

        /// <summary>
        /// The address objects and the control-kind list start out non-null, so callers can fill
        /// them without null checks.
        /// </summary>
        public ПакетЗапросовДанныеОКДЛ()
        {
            // Used for both the postal address and the address for postal notices, each as its own
            // instance.
            адрес = new ПакетЗапросовАдресКДЛ();
            адресПочтовыхУведомлений = new ПакетЗапросовАдресКДЛ();
            списокВидовКонтроля = new List<ПакетЗапросовСвВидКонтроля>();
        }
    }

    /// <summary>
    /// Адрес АУ
    /// </summary>
    public class ПакетЗапросовАдресКДЛ
    {
        /// <summary>
        /// Индекс
        /// </summary>
        public string индекс { get; set; }

        /// <summary>
        /// Регион
        /// </summary>
        public string регион { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        public string город { get; set; }

        /// <summary>
        /// Внутреннее адрес
        /// </summary>
        public string внутреннийАдрес { get; set; }

        /// <summary>
        /// Адрес одной строкой
        /// </summary>
        public string полныйАдрес { get; set; }

        /// <summary>
        /// Код территории
        /// </summary>
        public int? кодРегиона { get; set; }
    }

    /// <summary>
    /// Периоды и типы видов контроля АУ
    /// </summary>
    public class ПакетЗапросовСвВидКонтроля
    {
        /// <summary>
        /// Дата начала периода
        /// </summary>
        public string датаНачалаПериода { get; set; }

        /// <summary>
        /// Дата окончания периода
        /// </summary>
        public string датаОкончанияПериода { get; set; }

        /// <summary>
        /// Вид контроля. Пример:
        /// Предварительное управление
        /// Управление
        /// </summary>
        public string видКонтроля { get; set; }

        /// <summary>
        /// Вид контроля. Творительный падеж.
        /// Предварительным управлением.
        /// Управлением
        /// </summary>
        public string видКонтроляТворитПадеж { get; set; }
    }
}
