using System.Collections.Generic;

namespace OBVEVO.Domain.ControlPerson
{
    /// <summary>
    /// Request packet data for one controlled person; dates are kept as strings, so their format is
    /// set by whoever fills them, not by this type.
    /// </summary>
    public class ПакетЗапросовДанныеОКДЛ
    {
        /// <summary>
        /// Address objects and the control type list start non-null, so callers can set nested
        /// fields or enumerate without null checks on a freshly built packet.
        /// </summary>
        public ПакетЗапросовДанныеОКДЛ() 
        {
            this.адрес = new ПакетЗапросовАдресКДЛ();
            this.адресПочтовыхУведомлений = new ПакетЗапросовАдресКДЛ();
            this.списокВидовКонтроля = new List<ПакетЗапросовСвВидКонтроля>();
        }

        /// <summary>идентификатор КДЛ указывается при передаче изменений</summary>
        public int id { get; set; }
        
        /// <summary>Фамилия КДЛ</summary>
        public string фамилия  { get; set; }
        
        /// <summary>Имя КДЛ</summary>
        public string имя  { get; set; }
        
        /// <summary>Отчество КДЛ</summary>
        public string отчество  { get; set; }
        
        /// <summary>Полное имя КДЛ</summary>
        public string полноеИмя  { get; set; }
        
        /// <summary>Краткое имя КДЛ - родительный падеж</summary>
        public string сокрИмяРодПадеж  { get; set; }
        
        /// <summary>Краткое имя КДЛ - дательный падеж</summary>
        public string сокрИмяДатПадеж  { get; set; }
        
        /// <summary>Краткое имя КДЛ</summary>
        public string сокрИмя  { get; set; }
        
        /// <summary>Дата начала контроля</summary>
        public string датаНачалаКонтроля  { get; set; }
        
        /// <summary>Дата окончания контроля</summary>
        public string датаОкончанияКонтроля  { get; set; }

        /// <summary>Физическое лицо/юридическое лицо</summary>
        public bool физЛицо  { get; set; }
        
        /// <summary>Дата рождения в формате ISO<p align = "left" >
        /// ГГГГ-ММ-ДД
        /// </p></summary>
        public string датаРождения  { get; set; }
        
        /// <summary>Серия паспорта</summary>
        public string паспортСерия  { get; set; }
        
        /// <summary>Номер паспорта</summary>
        public string паспортНомер  { get; set; }
        
        /// <summary>Паспорт выдан</summary>
        public string паспортВыдан  { get; set; }
        
        /// <summary>Дата выдачи паспорта в формате ISO<p align = "left" >
        /// ГГГГ-ММ-ДД
        /// </p></summary>
        public string паспортДатаВыдачи  { get; set; }

        /// <summary>Вид контроля</summary>
        public string видКонтроля  { get; set; }

        /// <summary>Вид контроля - творительный падеж</summary>
        public string видКонтроляТворитПадеж  { get; set; }

        /// <summary>ИНН</summary>
        public string инн  { get; set; }
        
        /// <summary>СНИЛС</summary>
        public string снилс { get; set; }
        
        /// <summary>ОГРН</summary>
        public string огрн { get; set; }
        
        /// <summary>Пол <p align = "left" >
        /// true - Мужской пол
        /// false - женский пол
        /// </p></summary>
        public bool пол { get; set; }

        /// <summary>Адрес</summary>
        public ПакетЗапросовАдресКДЛ адрес { get; set; }

        /// <summary>Адрес почтовых уведомлений</summary>
        public ПакетЗапросовАдресКДЛ адресПочтовыхУведомлений { get; set; }


        /// <summary>Список видов контроля</summary>
        public IEnumerable<ПакетЗапросовСвВидКонтроля> списокВидовКонтроля { get; set; }
    }

    
    /// <summary>
    /// Address of a controlled person; every part is optional text, and the region code stays null
    /// when unknown rather than zero.
    /// </summary>
    public class ПакетЗапросовАдресКДЛ
    {
        /// <summary>Индекс</summary>
        public string индекс { get; set; }
        
        /// <summary>Регион</summary>
        public string регион { get; set; }
        
        /// <summary>Город</summary>
        public string город { get; set; }
        
        /// <summary>Внутренний адрес</summary>
        public string внутреннийАдрес { get; set; }
        
        /// <summary>Полный адрес</summary>
        public string полныйАдрес { get; set; }
        
        /// <summary>Код региона</summary>
        public int? кодРегиона { get; set; }
    }
    

    /// <summary>
    /// One control period with its control type, in the nominative and instrumental case, for
    /// insertion into generated text.
    /// </summary>
    public class ПакетЗапросовСвВидКонтроля
    {
        /// <summary>Дата начала периода</summary>
        public string датаНачалаПериода { get; set; }

        /// <summary>Дата окончания периода</summary>
        public string датаОкончанияПериода { get; set; }

        /// <summary>Вид контроля</summary>
        public string видКонтроля { get; set; }

        /// <summary>Вид контроля - творительный падеж</summary>
        public string видКонтроляТворитПадеж { get; set; }
    }
}
