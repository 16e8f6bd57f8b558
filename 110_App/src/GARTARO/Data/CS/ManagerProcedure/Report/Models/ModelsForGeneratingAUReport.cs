/*
 * Plain data classes for parts of the manager report, with no logic of their own. When
 * XmlSerializer or Json.NET writes them, each property name becomes an element or key name, so
 * renaming a property changes the output. Amounts, shares and dates are held as preformatted
 * strings. Активы holds a list of Группа_объектов_КМ, which holds a list of Категория_объектов_КМ,
 * and both levels carry cost summaries.
 */
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Активы
    {
        public string Наименование { get; set; }
        public List<Группа_объектов_КМ> Группы_объектов { get; set; }
        public СведенияОСтоимости Стоимость_активов { get; set; }
        public СведенияОСтоимости Стоимость_активов_в_залоге { get; set; }
    }

    public class Вопрос_собрания
    {
        public string Формулировка { get; set; }
        public string Решение { get; set; }
    }

    public class ВыплатаДолжнику
    {
        public string Дата { get; set; }
        public string Размер { get; set; }
    }

    public class Группа_объектов_КМ
    {
        public string Наименование { get; set; }
        public List<Категория_объектов_КМ> Категории_объектов { get; set; }
        public СведенияОСтоимости Стоимость_в_группе_КМ { get; set; }
        public СведенияОСтоимости Стоимость_в_группе_КМ_в_залоге { get; set; }
        /// <summary>
        /// The one integer field in these classes; every other scalar property here is a string.
        /// </summary>
        public int Номер_в_отчете { get; set; }
    }

    public class ДатыСудебногоДела
    {
        public string Принято_заявление { get; set; }
        public string Введена_процедура { get; set; }
        public string Резолютивная_часть { get; set; }
        public string Резолютивная_часть_ау { get; set; }
        public string Назначен_АУ { get; set; }
        public string Конец { get; set; }
        public string Продлена_до { get; set; }
        /// <summary>
        /// An array, whereas the other collections in these classes are Lists.
        /// </summary>
        public Продление[] История_продлений_процедуры { get; set; }
    }

    public class ДебиторскаяЗадолженность
    {
        public string Дебитор { get; set; }
        public string Сумма { get; set; }
        public string Доля_в_общей_задолженности { get; set; }
        public string Сумма_от_взыскания { get; set; }
        public string Примечание { get; set; }
        public string ИНН { get; set; }
        public Заседание_суда Заседание_суда { get; set; }
        public Претензия Претензия { get; set; }
    }
}
