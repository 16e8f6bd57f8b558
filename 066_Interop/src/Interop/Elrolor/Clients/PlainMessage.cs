/*
 * Plain field-only data shapes with no behaviour. MessageRow extends ProcedurePlainMessage, which
 * extends PlainMessage, so a MessageRow carries Revision, Body and id as well as its own string
 * fields; Процедура nests a Должник and a Сообщения_на_ефрсб, and АУ nests an СРО.
 */
using System;

namespace Interop.Elrolor.Clients
{
    public class PlainMessage
    {
        public int Revision;
        public string Body;
    }

    public class ProcedurePlainMessage : PlainMessage
    {
        public string id;
    }
    public class MessageRow : ProcedurePlainMessage
    {
#pragma warning disable 0649
        public string BankruptID;
        public string ArbitrManagerID;
        public string PublishDate;
        public string MessageInfo_MessageType;
        public string DecisionType;
        public string Number;
        public string MessageGUID;
    }

    public class Должник
    {
        public string Наименование;
        public string ИНН;
        public string ОГРН;
        public string СНИЛС;
        public string Адрес;
    }

    public class Запрос_сообщений_по_должнику
    {
        public string id;
        /// <summary>
        /// An int, so it is 0 when left unset.
        /// </summary>
        public int revision_greater_than;
        public string ИНН;
        public string СНИЛС;
        public string ОГРН;
    }

    public class Сообщения_на_ефрсб
    {
        /// <summary>
        /// Both are nullable, so an unset value is null rather than default DateTime.
        /// </summary>
        public DateTime? Первое;
        public DateTime? Последнее;
    }

    public class Процедура
    {
        public Должник Должник;
        public string[] Номера_судебных_дел;
        public Сообщения_на_ефрсб Сообщения_на_ефрсб;
    }
    public class СРО
    {
        public string Наименование;
        public string Сокращённое_наименование;
        public string Регистрационный_номер;
        public string ИНН;
        public string ОГРН;
        public string Адрес;
    }

    public class АУ
    {
        public string Фамилия;
        public string Имя;
        public string Отчество;
        public string Регистрационный_номер;
        public string ИНН;
        public СРО СРО;
    }
}
