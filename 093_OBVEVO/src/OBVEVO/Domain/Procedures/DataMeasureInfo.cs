/*
 * Holds a copy of a measure record in which the date the measure was taken is kept as text rather
 * than a date. FillData copies each property from a MeasureInfo in one pass and overwrites any
 * earlier values.
 */
using System;
using System.Globalization;

namespace OBVEVO.Domain.Procedures
{
    public class DataMeasureInfo
    {
        public int Номер { get; set; }

        public string ВидМеры { get; set; }

        public string ПринятаяМера { get; set; }

        public string ДатаПринятойМеры { get; set; }

        public string Результат { get; set; }

        public bool ИзДелопроизводства { get; set; }

        public string ДанныеОбИсходящем { get; set; }

        public Guid? IDИсходящего { get; set; }

        public string НаименованиеПолучателя { get; set; }

        /// <summary>
        /// The measure argument must not be null, because every property is read from it.
        /// </summary>
        public void FillData(MeasureInfo measure)
        {

            // Stays empty when the source has no date, so this property gets an empty string
            // instead of null.
            string tempDate = string.Empty;


            if (measure.ДатаПринятойМеры != null)
            {
                // Invariant "f" gives the long date plus a 24-hour short time, so 15 June 2009 at
                // 13:45 becomes "Monday, 15 June 2009 13:45" on any machine.
                tempDate = measure.ДатаПринятойМеры.Value.ToString("f", CultureInfo.InvariantCulture);

            }


            this.Номер = measure.Номер;
            this.ВидМеры = measure.ВидМеры;
            this.ПринятаяМера = measure.ПринятаяМера;
            this.ДатаПринятойМеры = tempDate;
            this.Результат = measure.Результат;
            this.ИзДелопроизводства = measure.ИзДелопроизводства;
            this.ДанныеОбИсходящем = measure.ДанныеОбИсходящем;
            this.IDИсходящего = measure.IDИсходящего;
            this.НаименованиеПолучателя = measure.НаименованиеПолучателя;
        }
    }
}
