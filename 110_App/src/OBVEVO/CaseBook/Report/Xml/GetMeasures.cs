/*
 * Builds the groups of property-preservation measures for the XML report of a bankruptcy
 * procedure. MeasuresType picks the fixed, ordered list of group names for the procedure type.
 * GetMeasuresInfo walks those names and fills each group from the procedure's MEASURES JSON by
 * exact name match. For the group "Иные меры" it also appends the measures that
 * GetMeasuresFromDocuments builds from correspondence. That method pairs each correspondence row
 * with the court decisions linked to it, which supply the result part of each measure.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.CaseBook.FinancialActivity;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Data;
using OBVEVO.CashBook.Report.Xml;
using OBVEVO.Data.DebtorDebt;
using OBVEVO.IntegrationBank;
using Newtonsoft.Json;
using OBVEVO.Domain.DebtorDebt;
using System.Xml;
using System.Web.Script.Serialization;
using OBVEVO.Data.Procedures;
using Excel = Microsoft.Office.Interop.Excel;
using OBVEVO.FinancialAnalysis;
using OBVEVO.Data.Specialists;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Класс для формирования выгрузки в XML формат для Меры по обеспечению сохранности имущества
    /// </summary>
    public class GetMeasures
    {
        /// <summary>
        /// Maps a procedure type name to the ordered group names of its report section. An unknown
        /// or null type gives null, which GetMeasuresInfo turns into an empty list. Every list ends
        /// with "Иные меры", the group that also receives measures built from correspondence. For
        /// example, "Реализация имущества" yields three groups.
        /// </summary>
        public static string[] MeasuresType(string procType)
        {
            string[] nabl = new string[]
            {
                "Совершение должником сделок с имуществом с письменного согласия ВУ",
                "Требования, предъявленные в АС, о признании недействительности сделок",
                "Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества",
                "Ходатайства в АС об отстранении руководителя должника от должности",
                "Иные меры"
            };

            string[] kp = new string[]
            {
                "Требования, предъявляемые в АС, о признании недействительности сделок",
                "Заявленные отказы от исполнения договоров и иных сделок",
                "Выявление и истребование имущества должника, находящегося во владении у третьих лиц",
                "Иные меры"
            };

            string[] ri = new string[]
            {
                "Требования, предъявляемые в АС, о признании недействительности сделок",
                "Ведение в судах дел по имуществу гражданина",
                "Иные меры"
            };

            string[] ru = new string[]
            {
                "Совершение должником сделок с имуществом с письменного согласия ФУ",
                "Требования, предъявляемые в АС, о признании недействительности сделок",
                "Участие ФУ в качестве третьего лица, на стороне должника",
                "Ходатайства о принятии мер по обеспечению сохранности имущества",
                "Иные меры"
            };

            string[] vu = new string[]
            {
                "Требования, предъявляемые в АС, о признании недействительности сделок",
                "Отказ от исполнения сделок должника",
                "Иные меры"
            };
            string[] otsutstv = new string[]
            {
                "Требования, предъявляемые в АС, о признании недействительности сделок",
                "Заявленные отказы от исполнения договоров и иных сделок",
                "Выявление и истребование имущества должника, находящегося во владении у третьих лиц",
                "Иные меры"
            };

            string[] measTypes;


            // Matching is exact and case-sensitive, so a type with extra spaces or a different
            // case falls to the default branch. A null string also goes to default.
            switch (procType)
            {
                case "Наблюдение":
                    measTypes = nabl;
                    break;
                case "Конкурсное производство":
                    measTypes = kp;
                    break;
                case "Реализация имущества":
                    measTypes = ri;
                    break;
                case "Реструктуризация долгов":
                    measTypes = ru;
                    break;
                case "Внешнее управление":
                    measTypes = vu;
                    break;

                case "Отсутствующий должник":
                    measTypes = otsutstv;
                    break;

                default:
                    measTypes = null;
                    break;
            }
            return measTypes;
        }


        /// <summary>
        /// Turns each correspondence row of the procedure, from the acceptance date up to now, into
        /// one measure. The subject, plus a date when a note exists, is what was undertaken, and
        /// the text and date of the linked court decisions are the result. Returns an empty list
        /// when there is no correspondence.
        /// </summary>
        public static List<Мера> GetMeasuresFromDocuments(VProcedureInfo procedureInfo)
        {
            DateTime dateFrom = new DateTime();
            // Falls back to the request acceptance date when the case acceptance date is empty, so
            // the period always has a start.
            if (procedureInfo.IsCaseAcceptDateNull())
            {
                dateFrom = procedureInfo.RequestAcceptDate;
            }
            else
            {
                dateFrom = procedureInfo.CaseAcceptDate;
            }
            CasebookCorrespondenceListDT dt = GARTARO.Data.Casebook.CasebookCorrespondenceTableAdapter.GetListFiltered(procedureInfo.MAN_PROC_ID, dateFrom, DateTime.Now, true);

            GARTARO.Data.Casebook.CasebookCourtDecisionTableAdapter.GetListFiltered(procedureInfo.MAN_PROC_ID, true);
            List<Мера> measuresFromDocuments = new List<Мера>();

            if (dt.Rows.Count > 0)
            {
                foreach (CasebookCorrespondenceListRow row in dt)
                {
                    string predprDate;
                    string predprResult;
                    // Without a note, the measure gets no date and the subject is kept untrimmed.
                    // With a note, the correspondence date is used and the subject is trimmed.
                    if (row.IsCL_NOTENull())
                    {
                        predprDate = null;
                        predprResult = row.SUBJECT;
                    }
                    else
                    {
                        predprDate = XMLModelDateHelper.GetDateString(row.CL_DATE);
                        predprResult = row.SUBJECT.Trim();
                    }

                    string resultDate = null;
                    string resultText = null;

                    Guid rowId = row.CORRESPONDENCE_ID;

                    // Issues one query per correspondence row and fetches only the decisions
                    // linked to this row's id.
                    CasebookCourtDecisionListDT courtDT = GARTARO.Data.Casebook.CasebookCourtDecisionTableAdapter.GetListFiltered(procedureInfo.MAN_PROC_ID, true, rowId);
                    if (courtDT.Rows.Count > 0)
                    {
                        foreach (CasebookCourtDecisionListRow courtRow in courtDT)
                        {
                            // This appends "; " before each further decision that has a result text, so
                            // every such decision's text is kept; the last one's date survives.
                            if (!string.IsNullOrEmpty(resultText) && courtRow.IsRESULT_0Null() != true && courtRow.IsRESULTNull() == false)
                                resultText += "; ";

                            // Если решение вынесено - мы пишем это как результат
                            if (courtRow.IsRESULT_0Null() != true)
                            {
                                // A decision with a result date but no result text still sets the
                                // date and adds no text.
                                resultText = courtRow.IsRESULTNull() == false ? resultText + courtRow.RESULT : resultText;
                                resultDate = courtRow.IsRESULT_0Null() == false ? XMLModelDateHelper.GetDateString(courtRow.RESULT_0) : null;
                            }
                        }
                    }

                    // A row with no decisions, or with no decision that has a result date, still
                    // yields a measure, with a null result text and date.
                    Мера measure = new Мера
                    {
                        Предпринято = new Результат
                        {
                            Текстом = predprResult,
                            Дата = predprDate
                        },
                        Результат = new Результат
                        {
                            Текстом = resultText,
                            Дата = resultDate
                        }
                    };
                    measuresFromDocuments.Add(measure);
                }
            }
            return measuresFromDocuments;
        }


        /// <summary>
        /// Returns one group per name from MeasuresType, in that order, including groups with no
        /// measures, so every expected group appears in the report. JSON entries whose kind matches
        /// no group name are dropped.
        /// </summary>
        public List<Группа_мер> GetMeasuresInfo(VProcedureInfo procedureInfo)
        {
            string[] measTypes = MeasuresType(procedureInfo.PROC_TYPE);

            List<Группа_мер> result = new List<Группа_мер>();

            JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
            // Each JSON entry names its group in ВидМеры. A null or empty list leaves every group
            // empty except "Иные меры", which can still get measures from documents.
            List<MeasuresJson> measJson = jsSerializer.Deserialize<List<MeasuresJson>>(procedureInfo.MEASURES);

            if (measTypes == null)
                return result;

            foreach (string measType in measTypes)
            {
                List<Мера> mera = new List<Мера>();

                if (measJson != null && measJson.Count > 0)
                {
                    foreach (MeasuresJson measure in measJson)
                    {
                        if (measure.ВидМеры == measType)
                        {
                            // Both parts of the measure take ДатаПринятойМеры as their date; only
                            // the text differs between the measure taken and its result.
                            Мера einMera = new Мера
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
                            mera.Add(einMera);
                        }
                    }
                }


                // Добавляем "Иные меры", которым соответствуют документы из папки Корреспонденция
                if (measType == "Иные меры")
                {
                    // Document-based measures are added after the JSON ones, so they come last in
                    // this group.
                    List<Мера> measuresFromDocuments = GetMeasuresFromDocuments(procedureInfo);
                    mera.AddRange(measuresFromDocuments);
                }

                Группа_мер grMer = new Группа_мер
                {
                    Наименование = measType,
                    Меры_в_группе = mera.ToArray()
                };
                result.Add(grMer);
            }

            return result;

        }
    }
}
