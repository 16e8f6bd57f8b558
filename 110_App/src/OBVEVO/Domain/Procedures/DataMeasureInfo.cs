using System;
using System.Globalization;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Содержит информацию
    /// </summary>
    public class DataMeasureInfo
    {
        /// <summary>
        /// Gets or sets the Номер.
        /// Номер не возвращается, а устанавливается в отчетном классе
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
        public string ДатаПринятойМеры { get; set; }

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
        /// Уникальный идентификатор исходящегодокументов
        /// </summary>
        /// <value></value>
        public Guid? IDИсходящего { get; set; }    

        /// <summary>
        /// Наименование получателя
        /// </summary>
        public string НаименованиеПолучателя { get; set; }



        /// <summary>
        /// Copies a MeasureInfo into its string-based report form. The nullable date becomes the
        /// invariant "f" pattern (full date, short time), or an empty string when it is missing.
        /// The Входящие replies are not copied. A null measure throws NullReferenceException.
        /// </summary>
        public void FillData(MeasureInfo measure)
        {
            // Stays empty when the measure has no date, so the report shows a blank cell instead
            // of a placeholder date.
            string dateprinyatoemory = string.Empty;
            if (measure.ДатаПринятойМеры.HasValue)
                dateprinyatoemory = measure.ДатаПринятойМеры.Value.ToString("f", CultureInfo.InvariantCulture);
            Номер = measure.Номер;
            ВидМеры = measure.ВидМеры;
            ПринятаяМера = measure.ПринятаяМера;
            ДатаПринятойМеры = dateprinyatoemory;
            Результат = measure.Результат;
            ИзДелопроизводства = measure.ИзДелопроизводства;
            ДанныеОбИсходящем = measure.ДанныеОбИсходящем; ;
            IDИсходящего = measure.IDИсходящего;
            НаименованиеПолучателя = measure.НаименованиеПолучателя;
        }
    }
}
