/*
 * Plain data holders: MeasureInfo describes one numbered measure with an optional date, a result
 * and outgoing-letter data, and carries a list of MeasureMailReply entries pairing an optional id
 * with its text.
 */
using System;
using OBVEVO.Data;

namespace OBVEVO.Model.Procedures
{
    public class MeasureInfo
    {
        public int Номер { get; set; }
        public string ВидМеры { get; set; }
        public string ПринятаяМера { get; set; }
        public DateTime? ДатаПринятойМеры { get; set; }
        public string Результат { get; set; }
        public bool ИзДелопроизводства { get; set; }
        public string ДанныеОбИсходящем { get; set; }
        /// <summary>
        /// The list is not created here, so it stays null until a caller assigns it.
        /// </summary>
        public System.Collections.Generic.List<MeasureMailReply> Входящие { get; set; }
        public Guid? IDИсходящего { get; set; }
        public string НаименованиеПолучателя { get; set; }
    }

    public class MeasureMailReply
    {
        public Guid? IDВходящего { get; set; }
        public string ДанныеОВходящем { get; set; }
    }

}
