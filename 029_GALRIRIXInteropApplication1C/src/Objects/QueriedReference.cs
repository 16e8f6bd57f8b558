/*
 * Builds the item selection for some catalogs through a 1C query that adds each item's postal
 * address. It falls back to the plain Select method when no query exists for the catalog or when
 * any step fails. CreateSelect caches the selection as a child named after the catalog.
 * CreateQuery prepares a Query on the parent server with two enumeration values as parameters, and
 * CreateJoinedQueryText picks one of four fixed query texts by local name. After success,
 * m_ColumnEnumerator holds the result's columns and m_IsManualTypeReference is false; after a
 * failure the flag is true and the columns are null.
 */
using System;
using System.Text;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class QueriedReference : Reference80
	{
		#region 1C:76 properties

		/// <summary>
		/// Контрагенты
		/// </summary>
		public const string APP1C_CONTRACTORS = "Контрагенты";
		/// <summary>
		/// Контактные лица
		/// </summary>
		public const string APP1C_CONTACT_PERSONS = "КонтактныеЛица";
		/// <summary>
		/// Физические лица
		/// </summary>
		public const string APP1C_NATURAL_PERSONS = "ФизическиеЛица";
		/// <summary>
		/// Пользователи
		/// </summary>
		public const string APP1C_USERS = "Пользователи";
		/// <summary>
		/// Организации
		/// </summary>
		public const string APP1C_ORGANIZATIONS = "Организации";
		#endregion

		/// <summary>
		/// Колонки выборки
		/// </summary>
		public object m_ColumnEnumerator;

		/// <summary>
		/// Если не получилось сделать запрос 1С-8 (Не смогли определить размер колонок)
		/// </summary>
		public bool m_IsManualTypeReference = true;
		
		public QueriedReference(string localName, object parent) : base(localName, parent)
		{
		}

		#region overrides
		/// <summary>
		/// When GetChild already finds a BaseObject under the selection name, that child is
		/// returned untouched, so the query is not run again and both fields keep their earlier
		/// values.
		/// </summary>
		public override BaseObject CreateSelect()
		{
			// For example, a local name of "Контрагенты" gives "Контрагенты.Выборка".
			string localName = string.Format("{0}.Выборка", this._localName);
			BaseObject findchild = GetChild(localName) as BaseObject;
			if(findchild == null)
			{
				// Created before the try so that both the query path and the fallback fill this
				// same object.
				findchild = new BaseObject(localName, this);
				try
				{
					// For catalogs without a query text, CreateQuery throws, which sends control
					// to the catch and the plain Select.
					Query qry = CreateQuery();
					// For a moment the field holds the whole query result, because both the
					// selection and the columns are read from it.
					this.m_ColumnEnumerator = qry.Execute();
					// "Выбрать" is called on the result object, and its return value fills the
					// selection child.
					findchild.Update(Server1C_8.InvokeMethodForObject(this.m_ColumnEnumerator, "Выбрать"));
					// Must come after the line above: it replaces the stored result with the
					// result's "Колонки" property, after which the result itself is no longer
					// kept.
					this.m_ColumnEnumerator = Server1C_8.GetPropertyForObject(this.m_ColumnEnumerator, "Колонки");
					// Cleared only once every earlier step has succeeded; an exception anywhere
					// above leaves the flag to the catch.
					m_IsManualTypeReference = false;
				}
				catch(Exception ex)
				{
					// Logged at Info level and swallowed, so callers learn of the failure only
					// through m_IsManualTypeReference.
					m_Log.Info(ex.Message, ex);
					// A failure at any step resets to the manual state, even after "Выбрать" has
					// already filled the child; the child is then refilled from Select.
					this.m_IsManualTypeReference = true;
					this.m_ColumnEnumerator = null;
					// Select is invoked on this reference itself, and no column collection is kept
					// for it.
					findchild.Update(InvokeMethod("Select"));
					return findchild;
				}
			}
			return findchild;
		}
		#endregion
		#region QueriedReference methods
		/// <summary>
		/// Builds the Query from the parent server, sets its two parameters and assigns the text
		/// chosen by local name. It throws NotSupportedException when no text exists for the
		/// catalog.
		/// </summary>
		private Query CreateQuery()
		{
			string queryText = CreateJoinedQueryText();
			// The comparison works because CreateJoinedQueryText returns exactly string.Empty for
			// unsupported names, never null.
			if(queryText == string.Empty)
			{
				throw new NotSupportedException( string.Format("Нет запроса для справочника \"{0}\"", this._localName));
			}
				
			Query resQuery = new Query( this.m_Parent);
			// m_Parent must be a Server1C_8. With any other parent the as cast gives null and this
			// line throws NullReferenceException, which CreateSelect also turns into the Select
			// fallback.
			resQuery.Update( (m_Parent as Server1C_8).CreateObject("Запрос"));
			// Both values are reached through the parent's "Перечисления" property: the "Адрес"
			// value of ТипыКонтактнойИнформации and the "ФизЛицо" value of ЮрФизЛицо.
			Object enums = this.m_Parent.GetProperty("Перечисления");
			Object Адрес = Server1C_8.GetPropertyForObject( 
				Server1C_8.GetPropertyForObject(enums, "ТипыКонтактнойИнформации"), 
				"Адрес");
			Object физЛицо = Server1C_8.GetPropertyForObject( 
				Server1C_8.GetPropertyForObject(enums, "ЮрФизЛицо"), 
				"ФизЛицо");
			// Both parameters are set for every catalog, even though the natural-person and
			// contact-person texts only use &АдресСсылка.
			resQuery.SetParameter("АдресСсылка", Адрес);
			resQuery.SetParameter("ФизЛицоСсылка", физЛицо );
			// The text is assigned last; the query runs later, when CreateSelect calls Execute.
			resQuery.Text = queryText;
			return resQuery;
		}

		/// <summary>
		/// Get joined query text, depending on reference type
		/// </summary>
		private string CreateJoinedQueryText()
		{
			// An exact, case-sensitive match on the local name. Of the five constants, only
			// APP1C_USERS has no case, so "Пользователи" reaches the default, CreateQuery throws,
			// and CreateSelect falls back to Select.
			switch(this._localName)
			{
				case QueriedReference.APP1C_CONTRACTORS:
					return GetQueryText_forContractors();
				case QueriedReference.APP1C_CONTACT_PERSONS:
					return GetQueryText_forContactPersons();
				case QueriedReference.APP1C_NATURAL_PERSONS:
					return GetQueryText_forNaturalPersons();
				case QueriedReference.APP1C_ORGANIZATIONS:
					return GetQueryText_forOrganizations();
				default: return string.Empty;
			}
		}

		/// <summary>
		/// Contractor query: catalog fields plus a postal address and a computed kind column. The
		/// order of the select list is the order of the result's columns.
		/// </summary>
		private string GetQueryText_forContractors()
		{
			StringBuilder qryBilder = new StringBuilder();
			// Every fragment ends in padding spaces, which are the only separators once the pieces
			// are joined. A fragment added without a trailing space would run its last word into
			// the next fragment, for example "Комментарий," straight into
			// "Контрагенты.Представление".
			qryBilder.Append("SELECT                                                                       ");
			qryBilder.Append("    Контрагенты.Наименование,                                                ");
			qryBilder.Append("    Адреса.ПочтовыйАдрес,                                                    ");
			qryBilder.Append("    Контрагенты.НаименованиеПолное,                                          ");
			qryBilder.Append("    Контрагенты.Комментарий,                                                 ");
			qryBilder.Append("    Контрагенты.Представление,                                               ");
			qryBilder.Append("    Контрагенты.ИНН,                                                         ");
			qryBilder.Append("    Контрагенты.КодПоОКПО,                                                   ");
			qryBilder.Append("    Контрагенты.КПП,                                                         ");
			qryBilder.Append("    Контрагенты.ОсновнойБанковскийСчет.Представление,                        ");
			qryBilder.Append("    Контрагенты.ДокументУдостоверяющийЛичность,                              ");
			// Compares the contractor's ЮрФизЛицо with &ФизЛицоСсылка. A match yields
			// "ЧастноеЛицо"; anything else yields "Юр. лицо". The result goes into the
			// ВидКонтрагента column.
			qryBilder.Append("    CASE                                                                     ");
			qryBilder.Append("        WHEN Контрагенты.ЮрФизЛицо.Ссылка = &ФизЛицоСсылка                   ");
			qryBilder.Append("        THEN \"ЧастноеЛицо\"                                                 ");
			qryBilder.Append("    ELSE \"Юр. лицо\"                                                        ");
			qryBilder.Append("    END AS ВидКонтрагента                                                    ");
			qryBilder.Append("FROM                                                                         ");
			qryBilder.Append("    Справочник.Контрагенты AS Контрагенты                                    ");
			// The LEFT JOIN keeps contractors that have no matching address, leaving ПочтовыйАдрес
			// empty. A contractor with two matching postal records appears twice.
			qryBilder.Append("    LEFT JOIN                                                                ");
			qryBilder.Append("        (SELECT                                                              ");
			qryBilder.Append("             Контакты.Представление AS ПочтовыйАдрес,                        ");
			qryBilder.Append("             Контакты.Объект.Ссылка AS Ссылка                                ");
			qryBilder.Append("         FROM                                                                ");
			qryBilder.Append("             РегистрСведений.КонтактнаяИнформация AS Контакты                ");
			qryBilder.Append("         WHERE                                                               ");
			// Keeps only address records whose kind name, or the kind cast to a string with
			// ВЫРАЗИТЬ, contains "почт" anywhere, since LIKE has % on both sides.
			qryBilder.Append("             Контакты.Тип.Ссылка = &АдресСсылка                              ");
			qryBilder.Append("             AND (Контакты.Вид.Наименование LIKE \"%почт%\"                  ");
			qryBilder.Append("                  OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")       ");
			qryBilder.Append("        ) AS Адреса                                                          ");
			// Each address row is matched to its catalog item through the owning object's
			// reference.
			qryBilder.Append("    ON Контрагенты.Ссылка = Адреса.Ссылка                                    ");
			return qryBilder.ToString();
		}

		/// <summary>
		/// Natural-person query: the same address join, but with no kind column and no use of
		/// &amp;ФизЛицоСсылка.
		/// </summary>
		private string GetQueryText_forNaturalPersons()
		{
			StringBuilder qryBilder = new StringBuilder();
			qryBilder.Append("SELECT                                                                  ");
			qryBilder.Append("   ФизическиеЛица.Наименование,                                         ");
			qryBilder.Append("   Адреса.ПочтовыйАдрес,                                                ");
			qryBilder.Append("   ФизическиеЛица.ИНН,                                                  ");
			qryBilder.Append("   ФизическиеЛица.Комментарий,                                          ");
			qryBilder.Append("   ФизическиеЛица.МестоРождения,                                        ");
			qryBilder.Append("   ФизическиеЛица.ДатаРождения                                          ");
			qryBilder.Append("FROM                                                                    ");
			qryBilder.Append("   Справочник.ФизическиеЛица AS ФизическиеЛица                          ");
			qryBilder.Append("   LEFT JOIN                                                            ");
			qryBilder.Append("       (SELECT                                                          ");
			qryBilder.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			qryBilder.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			qryBilder.Append("        FROM                                                            ");
			qryBilder.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			qryBilder.Append("        WHERE                                                           ");
			qryBilder.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			qryBilder.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			qryBilder.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			qryBilder.Append("       ) AS Адреса                                                      ");
			qryBilder.Append("      ON ФизическиеЛица.Ссылка = Адреса.Ссылка                          ");
			return qryBilder.ToString();
		}

		/// <summary>
		/// Organization query: the same shape as the contractor query, adding Префикс and the
		/// classifier names, with the same CASE for ВидКонтрагента.
		/// </summary>
		private string GetQueryText_forOrganizations()
		{
			StringBuilder qryBilder = new StringBuilder();
			qryBilder.Append("SELECT                                                                  ");
			qryBilder.Append("   Организации.Наименование,                                            ");
			qryBilder.Append("   Адреса.ПочтовыйАдрес,                                                ");
			qryBilder.Append("   Организации.Префикс,                                                 ");
			qryBilder.Append("   Организации.НаименованиеПолное,                                      ");
			qryBilder.Append("   Организации.ИНН,                                                     ");
			qryBilder.Append("   Организации.НаименованиеОКОПФ,                                       ");
			qryBilder.Append("   Организации.НаименованиеОКФС,                                        ");
			qryBilder.Append("   Организации.НаименованиеИМНС,                                        ");
			qryBilder.Append("   Организации.НаименованиеОКВЭД,                                       ");
			qryBilder.Append("   CASE                                                                 ");
			qryBilder.Append("       WHEN Организации.ЮрФизЛицо.Ссылка = &ФизЛицоСсылка               ");
			qryBilder.Append("       THEN \"ЧастноеЛицо\"                                             ");
			qryBilder.Append("   ELSE \"Юр. лицо\"                                                    ");
			qryBilder.Append("   END AS ВидКонтрагента                                                ");
			qryBilder.Append("FROM                                                                    ");
			qryBilder.Append("   Справочник.Организации AS Организации                                ");
			qryBilder.Append("   LEFT JOIN                                                            ");
			qryBilder.Append("       (SELECT                                                          ");
			qryBilder.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			qryBilder.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			qryBilder.Append("        FROM                                                            ");
			qryBilder.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			qryBilder.Append("        WHERE                                                           ");
			qryBilder.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			qryBilder.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			qryBilder.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			qryBilder.Append("       ) AS Адреса                                                      ");
			qryBilder.Append("   ON Организации.Ссылка = Адреса.Ссылка                                ");

			return qryBilder.ToString();
		}

		/// <summary>
		/// Contact-person query: name parts, position, description, birth date and postal address.
		/// Here the address is the fifth column, not the second as in the other three queries.
		/// </summary>
		private string GetQueryText_forContactPersons()
		{
			StringBuilder qryBilder = new StringBuilder();
			qryBilder.Append("SELECT                                                                  ");
			qryBilder.Append("   КонтактныеЛица.Наименование,                                         ");
			qryBilder.Append("   КонтактныеЛица.Фамилия,                                              ");
			qryBilder.Append("   КонтактныеЛица.Имя,                                                  ");
			qryBilder.Append("   КонтактныеЛица.Отчество,                                             ");
			qryBilder.Append("   Адреса.ПочтовыйАдрес,                                                ");
			qryBilder.Append("   КонтактныеЛица.Должность,                                            ");
			qryBilder.Append("   КонтактныеЛица.Описание,                                             ");
			qryBilder.Append("   КонтактныеЛица.ДатаРождения                                          ");
			qryBilder.Append("FROM                                                                    ");
			qryBilder.Append("   Справочник.КонтактныеЛица AS КонтактныеЛица                          ");
			qryBilder.Append("   LEFT JOIN                                                            ");
			qryBilder.Append("       (SELECT                                                          ");
			qryBilder.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			qryBilder.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			qryBilder.Append("        FROM                                                            ");
			qryBilder.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			qryBilder.Append("        WHERE                                                           ");
			qryBilder.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			qryBilder.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			qryBilder.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			qryBilder.Append("       ) AS Адреса                                                      ");
			qryBilder.Append("   ON КонтактныеЛица.Ссылка = Адреса.Ссылка                             ");
			return qryBilder.ToString();
		}
		#endregion
	}
}
