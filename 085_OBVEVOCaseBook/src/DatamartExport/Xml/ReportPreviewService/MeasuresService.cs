/*
 * Builds the report's lists of measures taken in a procedure, grouped by the measure types that
 * apply to the procedure type. GetMeasuresInfo gets a key-to-heading map from MeasuresType and
 * deserializes the procedure's JSON measure list. For each map key it collects the matching
 * entries into one group, with dated entries sorted first. The 'Иные меры' group also receives
 * measures that GetMeasuresFromDocuments builds from outgoing mails and the replies to them.
 * GetPriseDate supplies the date parse that the sorting in both methods relies on.
 */
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using OBVEVO.DataExchange.Xml;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public class MeasuresService
    {
        /// <summary>
        /// Keys are the short type names stored in the measure JSON and values are the full
        /// headings printed in the report. Every map has an 'Иные меры' key. Any other procedure
        /// name, null included, returns null. The maps are rebuilt on every call.
        /// </summary>
        public Dictionary<string, string> MeasuresType(string procType)
        {
            // наблюдение
            var measureTypeObservation = new Dictionary<string, string>
            {
                {"Совершение должником сделок с имуществом с письменного согласия ВУ", "Совершение должником сделок с имуществом с письменного согласия временного управляющего" },
                {"Требования, предъявляемые в АС, о признании недействительности сделок", "Требования, предъявленные в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником (суть требования)" },
                {"Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества", "Ходатайства перед арбитражным судом о дополнительных мерах по обеспечению сохранности имущества" },
                {"Ходатайства в АС об отстранении руководителя должника от должности", "Ходатайства в арбитражный суд об отстранении руководителя должника от должности" },
                {"Иные меры", "Иные меры" }
            };

            // конкурсное производство
            var measureTypeLiquidation = new Dictionary<string, string>
            {
                {"Требования, предъявляемые в АС, о признании недействительности сделок", "Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником" },
                {"Заявленные отказы от исполнения договоров и иных сделок", "Заявленные отказы от исполнения договоров и иных сделок" },
                {"Выявление и истребование имущества должника, находящегося во владении у третьих лиц", "Выявление и истребование имущества должника, находящегося во владении у третьих лиц, в том числе" },
                {"Иные меры", "Иные меры" }
            };
            // реализация имущества гражданина
            var measureTypeSelling = new Dictionary<string, string>
            {
                {"Требования, предъявляемые в АС, о признании недействительности сделок", "Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником" },
                {"Ведение в судах дел по имуществу гражданина", "Ведение в судах дел об истребовании или о передаче имущества гражданина либо в пользу гражданина" },
                {"Иные меры", "Иные меры" }
            };
            // Реструктуризация Долгов
            var measureTypeStructuring = new Dictionary<string, string>
            {
                {"Совершение должником сделок с имуществом с письменного согласия ФУ", "Совершение должником сделок с имуществом с письменного согласия финансового управляющего" },
                {"Требования, предъявляемые в АС, о признании недействительности сделок", "Заявления, предъявленные в арбитражный суд, о признании недействительными сделок по основаниям, предусмотренным статьями 61.2 и 61.3 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также сделок, совершенных с нарушением Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ (суть требования)" },
                {"Участие ФУ в качестве третьего лица, на стороне должника", "Информация об участии финансового управляющего в качестве третьего лица, не заявляющего самостоятельных требований относительно предмета спора, на стороне должника в судах по спорам, касающимся имущества" },
                {"Ходатайства о принятии мер по обеспечению сохранности имущества", "Ходатайства перед арбитражным судом о принятии мер по обеспечению сохранности имущества должника, а также об отмене таких мер" },
                {"Отказ от исполнения сделок должника", "Отказ от исполнения сделок должника, заявленный в порядке, установленном Федеральным законом «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ" },
                {"Иные меры", "Иные меры" }
            };

            Dictionary<string, string> measureType;

            // Names are matched exactly and case-sensitively, so a lowercase 'наблюдение' falls to
            // the default branch and yields null.
            switch (procType)
            {
                case "Наблюдение":
                    measureType = measureTypeObservation;
                    break;
                case "Конкурсное производство":
                    measureType = measureTypeLiquidation;
                    break;
                case "Реализация имущества":
                    measureType = measureTypeSelling;
                    break;
                case "Реструктуризация долгов":
                    measureType = measureTypeStructuring;
                    break;
                default:
                    measureType = null;
                    break;
            }
            return measureType;
        }

        #region Method


        /// <summary>
        /// Parses with DateTime.TryParse under the current culture. Null, empty and unparsable
        /// strings all return DateTime.MinValue, and callers use that value to tell undated
        /// measures from dated ones.
        /// </summary>
        private DateTime GetPriseDate(string stringDate)
        {
            DateTime date;
            return DateTime.TryParse(stringDate, out date) ? date : DateTime.MinValue;
        }

        /// <summary>
        /// Makes one measure per outgoing mail returned for the procedure. The mail's text and send
        /// date become what was done, and its replies supply the result. The period passed runs
        /// from the start resolution date to now, and true is passed as the include-report flag.
        /// </summary>
        public List<Мера> GetMeasuresFromDocuments(Data.ManagerProcedureDS.ManagerProcedureRow procedureInfo)
        {
            DateTime dateResolute = new DateTime();
            // The resolution start date is preferred, and procedure_start is the fallback when it
            // is null.
            if (procedureInfo.Isproc_start_resoluteNull())
            {
                dateResolute = procedureInfo.procedure_start;
            }
            else
            {
                dateResolute = procedureInfo.proc_start_resolute;
            }

            var mails = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(procedureInfo.manproc_id, dateResolute, DateTime.Now, true);
            var mailsIn = MailInBO.GetByManProcIdAndIncludeReport(procedureInfo.manproc_id, true);
            var measures = new List<Мера>();

            if (mails.MailOut.Count > 0)
            {
                foreach (var mail in mails.MailOut)
                {
                    string mailDate;
                    string mailResult;
                    // A mail without a send date keeps a null date and untrimmed text, so it lands
                    // in the undated tail of the returned list.
                    if (mail.Issend_dateNull())
                    {
                        mailDate = null;
                        mailResult = mail.report_string;
                    }
                    else
                    {
                        // GetPriseDate later re-parses this string for sorting; a string it cannot
                        // parse puts the measure among the undated ones.
                        mailDate = XMLModelDateHelper.GetDateString(mail.send_date);

                        mailResult = mail.report_string.Trim();
                    }

                    //получение результата
                    string resultMeasureDate = null;
                    string resultMeasureResult = null;
                    var replyId = mail.mail_id;
                    // Replies are found by passing the outgoing mail's mail_id as the reply id.
                    var mailsReaspose =
                        MailInBO.GetByManProcIDIncludeReportAndReplyId(procedureInfo.manproc_id, true, replyId);

                    if (mailsReaspose.MailIn.Count > 0)
                    {
                        foreach (var mailIn in mailsReaspose.MailIn)
                        {
                            if (string.IsNullOrEmpty(resultMeasureResult))
                            {
                                resultMeasureResult += "; ";
                            }

                            if (!mailIn.include_report)
                            {
                                continue;
                            }

                            // Each reply that passes the include_report check overwrites both
                            // result fields, so the last such reply in the returned order wins. A
                            // null report_string or receipt_date becomes null.
                            resultMeasureResult = !mailIn.Isreport_stringNull()
                                                      ? mailIn.report_string
                                                      : null;

                            resultMeasureDate = !mailIn.Isreceipt_dateNull()
                                                    ? XMLModelDateHelper.GetDateString(mailIn.receipt_date)
                                                    : null;
                        }
                    }


                    // Добавление меры в массив
                    var measure = new Мера
                    {
                        Предпринято = new Результат
                        {
                            Текстом = mailResult,
                            Дата = mailDate
                        },
                        Результат = new Результат
                        {
                            Текстом = resultMeasureResult,
                            Дата = resultMeasureDate
                        }
                    };

                    measures.Add(measure);
                }
            }

            // Dated measures are ordered ascending by parsed date, and LINQ OrderBy is stable, so
            // equal dates keep mail order. Undated measures follow in their original order.
            // Example: A (later date), B (no date), C (earlier date) come out as C, A, B.
            var listWithTestButDate = measures.Where(Field => GetPriseDate(Field.Предпринято.Дата) != DateTime.MinValue)
                .OrderBy(Field => GetPriseDate(Field.Предпринято.Дата)).ToList();


            var listWithoutDate = measures.Where(Field => GetPriseDate(Field.Предпринято.Дата) == DateTime.MinValue)
                .ToList();

            listWithTestButDate.AddRange(listWithoutDate);
            return listWithTestButDate;
        }

        /// <summary>
        /// Produces one group per key of the procedure type's map, even when no entry matches, so
        /// every heading appears. An unrecognised p_name gives an empty list. Groups come out in
        /// the map's enumeration order.
        /// </summary>
        public List<Группа_мер> GetMeasuresInfo(Data.ManagerProcedureDS.ManagerProcedureRow procedureInfo)
        {
            string procType = procedureInfo.p_name;

            Dictionary<string, string> measureType = MeasuresType(procType);

            var measures = new List<Группа_мер>();

            //список мер
            var measuresList =
                new JavaScriptSerializer().Deserialize<List<MeasuresJson>>(procedureInfo.measure);

            if (measureType == null)
                return measures;

            foreach (var keyVal in measureType)
            {
                var measuresGroup = new List<Мера>();
                if (measuresList != null && measuresList.Count > 0)
                {
                    foreach (var measure in measuresList)
                    {
                        // Only entries whose ВидМеры equals the key exactly join this group, so
                        // entries with a type missing from the map appear in no group.
                        if (measure.ВидМеры != keyVal.Key)
                        {
                            continue;
                        }


                        // Добавление меры в массив
                        var measureGroup = new Мера
                        {
                            Предпринято = new Результат
                            {
                                Текстом = measure.ПринятаяМера,
                                Дата = measure.ДатаПринятойМеры
                            },
                            Результат = new Результат
                            {
                                Текстом = measure.Результат,
                                Дата = measure.ДатаПринятойМеры
                            }
                        };

                        // The measure's action and its result both carry ДатаПринятойМеры as their
                        // date.
                        measuresGroup.Add(measureGroup);
                    }
                }

                // Uses the same split as GetMeasuresFromDocuments: dated entries sorted ascending,
                // then undated entries in JSON order.
                var listWithTestButDateGroup =
                    measuresGroup.Where(Field => GetPriseDate(Field.Предпринято.Дата) != DateTime.MinValue)
                    .OrderBy(Field => GetPriseDate(Field.Предпринято.Дата)).ToList();


                var listWithoutDateGroup =
                    measuresGroup.Where(Field => GetPriseDate(Field.Предпринято.Дата) == DateTime.MinValue)
                    .ToList();

                listWithTestButDateGroup.AddRange(listWithoutDateGroup);


                // Dictionary keys are unique, so the mail lookup runs once per call. Mail measures
                // are appended after all JSON entries without re-sorting, so they follow even the
                // undated JSON entries.
                if (keyVal.Key == "Иные меры")
                {
                    var mailMeasures = GetMeasuresFromDocuments(procedureInfo);
                    listWithTestButDateGroup.AddRange(mailMeasures);
                }

                // Добавление группы мер в массив
                var measureGroupArray = new Группа_мер
                {
                    Наименование = $"{keyVal.Value}:",
                    Меры_в_группе = listWithTestButDateGroup.ToArray()
                };

                // The heading is the full map value with a colon added, for example 'Иные меры'
                // becomes 'Иные меры:'.
                measures.Add(measureGroupArray);
            }

            return measures;
        }

        #endregion
    }
}
