/*
 * Builds report packets for a controlled person. BuildPackets loads the person's rows with a raw
 * SQL query (ПолучитьДанныеОКДЛ). BuildPacket then turns each row into a ПакетЗапросовДанныеОКДЛ
 * with formatted dates, declined short names, split passport text, two addresses and a list of
 * control periods. The control periods come from ParseChangeLog, which scans the free-text change
 * log line by line for date-time stamps and takes the control-type name after the last one.
 * LoadPersonLabels separately reads observed-subject rows for a person and renders each as a
 * record number plus an asset kind name.
 */
using AmaCore;
using App.Data4;
using App.Resources;
using DataSync;
using PersonalPropertyReports;
using OBVEVO.Domain.ControlPerson;
using OBVEVO.Domain.Declension;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ControlPersonReport
    {
        #region Индивидуальный реестр контроля (ИРК)

        /// <summary>
        /// Построение списка экземпляров класса <see cref="ПакетЗапросовДанныеОКДЛ"/>
        /// </summary>
        /// <param name="personId">Идентификатор пакета контролируемого лица</param>
        /// <returns>Список экземпляров класса <see cref="ПакетЗапросовДанныеОКДЛ"/></returns>
        public static object BuildPackets(Guid personId)
        {
            // The query matches p.id and skips deleted rows, so the list holds one packet per
            // matching row, and an unknown or deleted id gives an empty list.
            PersonDataSet data = ПолучитьДанныеОКДЛ(personId);
            // The result is an untyped ArrayList returned as object, so callers must cast each
            // element to ПакетЗапросовДанныеОКДЛ.
            ArrayList packets = new ArrayList();
            foreach (PersonDataSet.PersonRecord row in data.cp_persons)
            {
                object packet = BuildPacket(row);
                packets.Add(packet);
            }
            return packets;
        }

        /// <summary>
        /// Построение экземпляра класса <see cref="ПакетЗапросовДанныеОКДЛ"/> по записи о контролируемом лице
        /// </summary>
        private static ПакетЗапросовДанныеОКДЛ BuildPacket(PersonDataSet.PersonRecord row)
        {
            // One short-date format is used for all three row dates, and each date stays an empty
            // string when its column is null.
            string dateFormat = StringTable.ShortDateFormat();

            string startControlDate = string.Empty;
            if (!row.Isstart_controlNull())
                startControlDate = row.start_control.ToString(dateFormat);

            string endControlDate = string.Empty;
            if (!row.Isend_controlNull())
                endControlDate = row.end_control.ToString(dateFormat);

            string birthDate = string.Empty;
            if (!row.Isdate_birthdayNull())
                birthDate = row.date_birthday.ToString(dateFormat);

            // The row is treated as a natural person only when person_fiz equals the Guid of
            // CreditorGroup.Person2; any other value takes the organisation branch below.
            bool isPerson = row.person_fiz == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);

            string fullName = string.Empty;
            string shortName = string.Empty;
            string shortNameGenitive = string.Empty;
            string shortNameDative = string.Empty;
            if (isPerson)
            {
                fullName = TextUtils.FormatPersonName(row.name_cont, row.patronymic, row.surname);
                shortName = TextUtils.FormatNameInitials(row.name_cont, row.patronymic, row.surname);
                // DeclineName receives the negated gender column, so the boolean is inverted
                // before it is used as the declension flag for both cases.
                shortNameGenitive = TitleDeclensionFormatter.DeclineName(shortName, Padezh.Genitive, !row.gender);
                shortNameDative = TitleDeclensionFormatter.DeclineName(shortName, Padezh.Dative, !row.gender);
            }
            else
            {
                // For an organisation the whole name is held in surname. The short name is that
                // text with abbreviations expanded, and it is declined as a phrase rather than as
                // a personal name.
                fullName = row.surname;
                shortName = TextUtils.ExpandAbbreviations(row.surname);
                shortNameGenitive = TextUtils.DeclinePhrase(shortName, Padezh.Genitive);
                shortNameDative = TextUtils.DeclinePhrase(shortName, Padezh.Dative);
            }

            // виды контроля из журнала изменений
            List<ControlPersonChangeLogInfo> changeLog = ParseChangeLog(row.change_log);
            // Each parsed change-log entry becomes one control-type block, in the order
            // ParseChangeLog returns them.
            List<ПакетЗапросовСвВидКонтроля> controlTypes = new List<ПакетЗапросовСвВидКонтроля>();
            foreach (ControlPersonChangeLogInfo logInfo in changeLog)
            {
                ПакетЗапросовСвВидКонтроля controlType = new ПакетЗапросовСвВидКонтроля();
                controlType.датаНачалаПериода = logInfo.StartControlDate.ToString(StringTable.ShortDateFormat());
                // An open-ended period is written with an empty finish date rather than being
                // dropped.
                if (!logInfo.FinishControlDate.HasValue)
                    controlType.датаОкончанияПериода = string.Empty;
                else
                    controlType.датаОкончанияПериода = logInfo.FinishControlDate.Value.ToString(StringTable.ShortDateFormat());
                controlType.видКонтроля = logInfo.ControlTypeName;
                controlType.видКонтроляТворитПадеж = logInfo.ControlTypeNameTP;
                controlTypes.Add(controlType);
            }

            ПакетЗапросовДанныеОКДЛ packet = new ПакетЗапросовДанныеОКДЛ();
            packet.id = row.id;
            packet.фамилия = row.surname;
            packet.имя = row.name_cont;
            packet.отчество = row.patronymic;
            packet.полноеИмя = fullName;
            packet.сокрИмяРодПадеж = shortNameGenitive;
            packet.сокрИмяДатПадеж = shortNameDative;
            packet.сокрИмя = shortName;
            packet.датаНачалаКонтроля = startControlDate;
            packet.датаОкончанияКонтроля = endControlDate;
            packet.физЛицо = isPerson;
            packet.датаРождения = birthDate;
            packet.паспортСерия = row.passport_ser;
            packet.паспортНомер = row.passport_number;
            // passport_data holds issuer and issue date in one text. Every match of the issue-date
            // pattern is removed and the rest is trimmed to give the issuer; the first match alone
            // gives the issue date, which is empty when nothing matches.
            packet.паспортВыдан = Regex.Replace(row.passport_data, StringTable.PassportIssueDatePattern(), string.Empty).Trim();
            packet.паспортДатаВыдачи = Regex.Match(row.passport_data, StringTable.PassportIssueDatePattern()).Value;
            // The control type is lowercased here. Its ablative form is declined from the
            // original-case name first and lowercased afterwards.
            packet.видКонтроля = row.control_type_name.ToLower();
            packet.видКонтроляТворитПадеж = TextUtils.DeclinePhrase(row.control_type_name, Padezh.Ablative).ToLower();
            packet.инн = row.inn;
            packet.снилс = row.snils;
            packet.огрн = row.ogrn;
            packet.пол = row.gender;

            // адрес
            packet.адрес.индекс = row.address_postindex;
            packet.адрес.регион = row.ctrl_ad_region;
            packet.адрес.город = row.address_city;
            packet.адрес.внутреннийАдрес = row.address_other;
            // The full address joins index, region, city and the remaining address text, in that
            // order, using the Standard join mode.
            packet.адрес.полныйАдрес = TextUtils.JoinParts(row.address_postindex, row.ctrl_ad_region, row.address_city, row.address_other, TextUtils.JoinMode.Standard);
            // The null check comes first because reading a null column through a typed DataSet
            // property throws; a missing code becomes null.
            if (!row.Isctrl_cs_region_ifnsNull())
                packet.адрес.кодРегиона = row.ctrl_cs_region_ifns;
            else
                packet.адрес.кодРегиона = null;

            // адрес почтовых уведомлений
            packet.адресПочтовыхУведомлений.индекс = row.post_address_postindex;
            packet.адресПочтовыхУведомлений.регион = row.post_ctrl_ad_region;
            packet.адресПочтовыхУведомлений.город = row.post_address_city;
            packet.адресПочтовыхУведомлений.внутреннийАдрес = row.post_address_other;
            packet.адресПочтовыхУведомлений.полныйАдрес = TextUtils.JoinParts(row.post_address_postindex, row.post_ctrl_ad_region, row.post_address_city, row.post_address_other, TextUtils.JoinMode.Standard);
            // The post region code is selected from the same adr join column as the main address
            // code, so both hold the same value whenever present.
            if (!row.Ispost_ctrl_cs_region_ifnsNull())
                packet.адресПочтовыхУведомлений.кодРегиона = row.post_ctrl_cs_region_ifns;
            else
                packet.адресПочтовыхУведомлений.кодРегиона = null;

            packet.списокВидовКонтроля = controlTypes;
            return packet;
        }

        /// <summary>
        /// Загрузка данных о контролируемом лице
        /// </summary>
        /// <returns>DataSet</returns>
        private static PersonDataSet ПолучитьДанныеОКДЛ(Guid personId)
        {
            var commandText = new StringBuilder();
            // Both joins are LEFT OUTER, so a person with no control type or no matching region
            // still returns a row, with those columns null. The post region comes from a subquery
            // keyed on address_region_id, the same key as the main region.
            commandText.Append(@"    SELECT p.id
                                        , knd.naim_sokr AS control_type_short_name
                                        , knd.naim_po_vz AS control_type_name
                                        , p.start_control
                                        , p.end_control
                                        , p.person_fiz
                                        , p.surname
                                        , p.name_cont
                                        , p.patronymic
                                        , p.date_birthday
                                        , p.inn
                                        , p.snils
                                        , p.gender
                                        , p.passport_ser
                                        , p.passport_number
                                        , p.passport_data
                                        , p.address_other
                                        , p.address_fulltext
                                        , adr.ctrl_ad_region
                                        , p.address_city
                                        , p.address_postindex
                                        , adr.ctrl_cs_region_ifns
                                        , p.post_address_other
                                        , p.post_address_city
                                        , p.post_address_postindex
                                        , (SELECT ctrl_ad_region FROM ctrl_addres_region WHERE ctrl_ad_region = p.address_region_id) AS post_ctrl_ad_region
                                        , p.ogrn
                                        , p.change_log
                                        , adr.ctrl_cs_region_ifns AS post_ctrl_cs_region_ifns
                                     FROM cp_persons AS p
                          LEFT OUTER JOIN ctrl_control_type_nd AS knd
                                       ON knd.n = p.ctrl_control_type_nd_id
                          LEFT OUTER JOIN ctrl_addres_region AS adr
                                       ON p.address_region_id = adr.ctrl_ad_region
                                    WHERE p.id = :1
                                      AND p.delete = FALSE");

            var result = new PersonDataSet();

            try
            {
                using (var DbCommand = DbConnectionManager.Connection.CreateCommand())
                {
                    DbCommand.CommandText = commandText.ToString();

                    // параметры
                    DbAdapterHelper.AddValueParameter(DbCommand, "person_id", personId);

                    // Новые данные
                    var DbDataAdapter = DbAdapterHelper.CreateAdapter(DbConnectionManager.Connection);

                    // Синонимы для таблиц
                    DbDataAdapter.TableMappings.Add(string.Empty, "cp_persons");
                    // The empty-name table mapping added just before sends the unnamed result set
                    // into the typed cp_persons table, which BuildPackets iterates.
                    DbDataAdapter.SelectCommand = DbCommand;

                    DbDataAdapter.Fill(result);
                    return result;
                }
            }
            catch (Exception ex)
            {
                // Any command, adapter or fill error is wrapped with the method name and the
                // original exception.
                throw new DataAccessException("Ошибка загрузки данных в метод 'ПолучитьДанныеОКДЛ'", ex);
            }

        }

        /// <summary>
        /// Метод получения списка ОМУ
        /// </summary>
        /// <param name="personId"></param>
        public static IEnumerable<string> LoadPersonLabels(Guid personId)
        {
            // Rows are ordered by record_number, so the labels come out in that order.
            var commandText = @"SELECT ons_subject_id
                                     , record_number
                                  FROM cp_observed_subject
                                 WHERE cp_persons_id = :1
                                 ORDER BY record_number";

            try
            {
                using (var DbCommand = DbConnectionManager.Connection.CreateCommand())
                {
                    DbCommand.CommandText = commandText;

                    // параметры
                    DbAdapterHelper.AddValueParameter(DbCommand, "person_id", personId);
                    // загрузка данных
                    System.Data.IDataReader DbDataReader = DbCommand.ExecuteReader();
                    List<string> result = new List<string>();
                    // The reader is disposed when the loop ends, and the command by the outer
                    // using block.
                    using (DbDataReader)
                    while (DbDataReader.Read())
                    {
                        object subjValue = DbDataReader["ons_subject_id"];
                        // A null or DBNull subject id becomes Guid.Empty, which is still passed on
                        // to the asset-type lookup rather than skipped.
                        Guid subjId = subjValue == null || subjValue == DBNull.Value ? Guid.Empty : (Guid)subjValue;
                        string subjName = RecordHelper.GetAssetKindName(RecordHelper.FindAssetType(subjId, null));
                        // Each label is the record number, a space, then the asset kind name; for
                        // example, record 3 with kind name K gives "3 K".
                        result.Add(Convert.ToString(DbDataReader["record_number"])
                            + " "
                            + subjName);
                    }

                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка загрузки списка ОМУ", ex);
            }
        }

        /// <summary>
        /// Исключает из текста ИРК (журнал изменений) всю информацию кроме типов контроля и дат начала/окончания
        /// </summary>
        /// <param name="changelog">текст ИРК (журнал изменений)</param>
        /// <returns></returns>
        public static List<ControlPersonChangeLogInfo> ParseChangeLog(string changelog)
        {
            // Null or empty text yields an empty list, so BuildPacket then produces no
            // control-type blocks.
            if (string.IsNullOrEmpty(changelog))
                return new List<ControlPersonChangeLogInfo>();
            List<ControlPersonChangeLogInfo> result = new List<ControlPersonChangeLogInfo>();
            using (var reader = new System.IO.StringReader(changelog))
            {
                string logLine = string.Empty;
                // Three patterns are used: a line that starts with "[" and a date, captured up to
                // the next "["; a date followed by a time; and a bare date.
                string patternDateTimeSpan = @"^\[\d{2}.\d{2}.\d{4}([^\[]*)";
                string patternDateTime = @"(\d{2}.\d{2}.\d{4} \d{1,2}:\d{2}:\d{2})";
                string patternDate = @"\d{2}.\d{2}.\d{4}";
                while (reader.Peek() != -1)
                {
                    logLine = reader.ReadLine();
                    ControlPersonChangeLogInfo logInfo = new ControlPersonChangeLogInfo();
                    string startControlDate = string.Empty,
                           finishControlDate = string.Empty,
                           controlTypeName = string.Empty;

                    // дата начала/окончания 
                    MatchCollection mc = Regex.Matches(logLine, patternDateTimeSpan);
                    // Bracketed line: the captured span must hold exactly two date-times, read as
                    // start then finish, or the line is skipped. For example, "[01.02.2020
                    // 10:00:00 05.03.2021 9:15:00 Supervision" gives start 01.02.2020 10:00:00 and
                    // finish 05.03.2021 9:15:00.
                    if (mc.Count > 0)
                    {
                        var mcDate = Regex.Matches(mc[0].Value, patternDateTime);
                        if (mcDate.Count != 2) continue;
                        startControlDate = mcDate[0].Value;
                        finishControlDate = mcDate[1].Value;
                    }
                    else // дата начала без даты окончания
                    {
                        // Otherwise, a line containing any date must hold exactly one date-time,
                        // which becomes the start with no finish. A line with no date at all is
                        // skipped.
                        mc = Regex.Matches(logLine, patternDate);
                        if (mc.Count > 0)
                        {
                            var mcDate = Regex.Matches(logLine, patternDateTime);
                            if (mcDate.Count != 1) continue;
                            startControlDate = mcDate[0].Value;
                        }
                        else
                        {
                            continue;
                        }
                    }

                    // вид контроля
                    if (mc.Count > 0)
                    {
                        // The control-type name is the trimmed text after the last date-time on
                        // the whole line; in the example above that is "Supervision". A date-time
                        // was already found on every path that reaches here, so the last match
                        // exists.
                        var mcDate = Regex.Matches(logLine, string.Format(@"\d{{2}}.\d{{2}}.\d{{4}} \d{{1,2}}:\d{{2}}:\d{{2}}", patternDateTime));
                        var matchDt = mcDate[mcDate.Count - 1];
                        var idx = matchDt.Index + matchDt.Value.Length;
                        controlTypeName = logLine.Substring(idx).Trim();
                        logInfo.ControlTypeName = controlTypeName;
                        // The ablative form is stored separately, for use where the control type
                        // follows a preposition in the report.
                        controlTypeName = TextUtils.DeclinePhrase(controlTypeName, Padezh.Ablative);
                        logInfo.ControlTypeNameTP = controlTypeName;
                    }

                    // The start must parse with DateTime.TryParse; if it does not, nothing is
                    // added and the loop moves on.
                    DateTime date = DateTime.MinValue;

                    if (DateTime.TryParse(startControlDate, out date))
                    {
                        logInfo.StartControlDate = date;
                        if (!string.IsNullOrEmpty(finishControlDate))
                        {
                            // A finish date that is present but fails to parse drops the whole
                            // line, not just the finish.
                            if (DateTime.TryParse(finishControlDate, out date))
                                logInfo.FinishControlDate = date;
                            else
                                continue;
                        }

                        // A line with valid dates but no text after them is dropped.
                        if (string.IsNullOrEmpty(controlTypeName)) continue;

                        result.Add(logInfo);
                    }
                }
            }
            // Entries with a finish date come first (true sorts before false when descending),
            // each group ordered by start date ascending. Open-ended periods therefore end the
            // list.
            return result.OrderByDescending(ri => ri.FinishControlDate.HasValue).ThenBy(ri => ri.StartControlDate).ToList();
        }
        #endregion
    }

}
