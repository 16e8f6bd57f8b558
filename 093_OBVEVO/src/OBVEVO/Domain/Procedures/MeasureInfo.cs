/*
 * Two mutable records with plain backing fields and no logic. MeasureInfo keeps numbered data
 * about a measure, including a date, a result, an outgoing item's id, text and recipient, and a
 * list of MeasureMailReply items. Each MeasureMailReply pairs an optional incoming id with its
 * text.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Procedures
{
    public class MeasureInfo
    {
        /// <summary>
        /// A plain int, so it is 0 until a number is assigned.
        /// </summary>
        int _номер; //п/н
        string _видМеры; //+вид приятой меры
        string _принятаяМера; //+вид принятой меры
        /// <summary>
        /// Nullable, so a missing date stays null rather than becoming DateTime.MinValue.
        /// </summary>
        DateTime? _датаПринятойМеры; //+дата принятия меры
        string _результат; //+результат
        /// <summary>
        /// False by default when nothing sets it.
        /// </summary>
        bool _изДелопроизводства; //+данные из делопроизводства
        string _данныеОбИсходящем;
        /// <summary>
        /// No list is created here, so Входящие is null until one is assigned; check it before
        /// adding to it or looping over it.
        /// </summary>
        List<MeasureMailReply> _входящие;
        /// <summary>
        /// Nullable, so a measure without an outgoing item can leave this id null.
        /// </summary>
        Guid? _iDИсходящего;
        string _наименованиеПолучателя;

        public int Номер
        {
            get { return _номер; }
            set { _номер = value; }
        }

        public string ВидМеры
        {
            get { return _видМеры; }
            set { _видМеры = value; }
        }

        public string ПринятаяМера
        {
            get { return _принятаяМера; }
            set { _принятаяМера = value; }
        }

        public DateTime? ДатаПринятойМеры
        {
            get { return _датаПринятойМеры; }
            set { _датаПринятойМеры = value; }
        }

        public string Результат
        {
            get { return _результат; }
            set { _результат = value; }
        }

        public bool ИзДелопроизводства
        {
            get { return _изДелопроизводства; }
            set { _изДелопроизводства = value; }
        }

        public string ДанныеОбИсходящем
        {
            get { return _данныеОбИсходящем; }
            set { _данныеОбИсходящем = value; }
        }

        public List<MeasureMailReply> Входящие
        {
            get { return _входящие; }
            set { _входящие = value; }
        }

        public Guid? IDИсходящего
        {
            get { return _iDИсходящего; }
            set { _iDИсходящего = value; }
        }

        public string НаименованиеПолучателя
        {
            get { return _наименованиеПолучателя; }
            set { _наименованиеПолучателя = value; }
        }
    }



    /// <summary>
    /// One entry of MeasureInfo.Входящие; both members may be null.
    /// </summary>
    public class MeasureMailReply
    {
        Guid? _iDВходящего;
        string _данныеОВходящем;

        public Guid? IDВходящего
        {
            get { return _iDВходящего; }
            set { _iDВходящего = value; }
        }

        public string ДанныеОВходящем
        {
            get { return _данныеОВходящем; }
            set { _данныеОВходящем = value; }
        }
    }



}
