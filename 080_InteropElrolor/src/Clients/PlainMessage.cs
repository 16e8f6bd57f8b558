/*
 * Plain data holders with public fields and no behaviour, filled and read by other code.
 * PlainMessage carries a revision and a body, ProcedurePlainMessage adds an id, and MessageRow
 * adds a further set of string fields on top of both. The Cyrillic-named classes nest: Процедура
 * holds a Должник, an array of strings and a Сообщения_на_ефрсб, and АУ holds an СРО.
 */
#pragma warning disable 1591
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

    /// <summary>
    /// Every field here is a string, including PublishDate, so values are stored as given and never
    /// parsed; Revision, Body and id come from the base classes.
    /// </summary>
    public class MessageRow : ProcedurePlainMessage
    {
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
        /// Being an int, this defaults to 0 when the caller does not set it.
        /// </summary>
        public int revision_greater_than;
        public string ИНН;

        public string СНИЛС;

        public string ОГРН;
    }

    public class Сообщения_на_ефрсб
    {
        /// <summary>
        /// Nullable, so a missing date stays null rather than becoming DateTime.MinValue.
        /// </summary>
        public System.Nullable<System.DateTime> Первое;

        public System.Nullable<System.DateTime> Последнее;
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
