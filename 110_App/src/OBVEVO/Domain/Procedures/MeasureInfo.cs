using System;
using System.Collections.Generic;
namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// A measure taken in the procedure together with its incoming replies; DataMeasureInfo is the
    /// flat string copy of it used in reports.
    /// </summary>
    public class MeasureInfo
    {
        /// <summary>
        /// Расчетный номер
        /// </summary>
        /// <value>The Номер.</value>
        public int Номер { get; set; }

        /// <summary>
        /// Gets or sets the вид меры.
        /// </summary>
        /// <value>The вид меры.</value>
        public string ВидМеры { get; set; } 

        /// <summary>
        /// Gets or sets the принятая мера.
        /// </summary>
        /// <value>The принятая мера.</value>
        public string ПринятаяМера { get; set; }

        /// <summary>
        /// Gets or sets the дата принятой меры.
        /// </summary>
        /// <value>The дата принятой меры.</value>
        public DateTime? ДатаПринятойМеры { get; set; }

        /// <summary>
        /// Gets or sets the результат.
        /// </summary>
        /// <value>The результат.</value>
        public string Результат { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [из делопроизводства].
        /// </summary>
        /// <value></value>
        public bool ИзДелопроизводства { get; set; }

        /// <summary>
        /// Gets or sets the данные об исходящем.
        /// </summary>
        /// <value>The данные об исходящем.</value>
        public string ДанныеОбИсходящем { get; set; }

        /// <summary>
        /// List of сведения о входящих
        /// </summary>
        /// <value></value>
        public List<MeasureMailReply> Входящие { get; set; }

        /// <summary>
        /// Уникальный идентификатор исходящего документы
        /// </summary>
        /// <value></value>
        public Guid? IDИсходящего { get; set; }

        /// <summary>
        /// Наименование получателя
        /// </summary>
        public string НаименованиеПолучателя { get; set; }
    }

    /// <summary>
    /// One incoming reply to a measure: an optional mail-object id and its text.
    /// </summary>
    public class MeasureMailReply
    {
        /// <summary>
        /// Gets or sets the ID of mail object
        /// </summary>
        /// <value></value>
        public Guid? IDВходящего { get; set; } 

        /// <summary>
        /// Gets or sets the данные об исходящем.
        /// </summary>
        /// <value>The данные об исходящем.</value>
        public string ДанныеОВходящем { get; set; }
    }
}
