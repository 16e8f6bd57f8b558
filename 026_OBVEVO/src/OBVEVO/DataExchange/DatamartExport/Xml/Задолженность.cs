/*
 * Nests Дебитор, Основание and Продажа_задолженности objects inside one record, with amounts as
 * doubles and the date as a string. Without XmlElement attributes, each element takes its
 * property's name.
 */
using System;

namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Задолженность
    {
        public Guid Идентификатор_Задолженности { get; set; }

        public long Номер { get; set; }

        public Дебитор Дебитор { get; set; }

        public double Сумма_задолженности { get; set; }

        public double Сумма_задолженности_текущая { get; set; }

        public string Дата_возникновения { get; set; }

        public Основание Основание { get; set; }

        public double Оценочная_стоимость { get; set; }

        public bool Предъявлено { get; set; }

        /// <summary>
        /// The element is named Продажа after the property, not after its type. By default
        /// XmlSerializer omits it when the value is null.
        /// </summary>
        public Продажа_задолженности Продажа { get; set; }

        public string Доп_информация { get; set; }

        public double Погашено_дебитором { get; set; }

        public double Взыскано_по_исполнительному_листу { get; set; }

        public double Списано { get; set; }
    }
}
