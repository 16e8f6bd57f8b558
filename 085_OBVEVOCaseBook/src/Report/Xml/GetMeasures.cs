    /*
     * Builds the measure groups of a procedure report, each group being a name and an array of
     * Мера entries that pair what was done with its result. GetMeasuresInfo is the entry point: it
     * takes the procedure type from the procedure row and gets the ordered group names from
     * MeasuresType. It then fills each group from the JSON list stored in the procedure's measure
     * field. The "Иные меры" group also gets entries that GetMeasuresFromDocuments builds from
     * outgoing mail and the incoming replies linked to it. No state is kept between calls; every
     * call reads the data again.
     */
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using OBVEVO.Data.BO;
    using OBVEVO.Data;
    using OBVEVO.CaseBook.Xml;
    using System.Web.Script.Serialization;
    using OBVEVO.Data.BO.Mail;
    using OBVEVO.DataExchange.Xml;

    namespace OBVEVO.CaseBook.Report.Xml
    {
        using MailOut = OBVEVO.Data.MailOutDS.MailOutRow;
        using MailIn = OBVEVO.Data.MailDS.MailInRow;



        /// <summary>
        /// Only GetMeasuresInfo needs an instance; the two static helpers work solely from their
        /// arguments and data loaded through the BO classes.
        /// </summary>
        public class GetMeasures //Сведения_о_принятых_мерах_по_обеспечению_сохранности_имущества_должника
        {

            //Заполняем список в зависимости от типа процедуры
            public static string[] MeasuresType(string procType)
            {
                // Each procedure type has its own fixed list of group names. The array order
                // becomes the order of groups in the report. Every list ends with "Иные меры", the
                // only group that also receives measures built from documents.
                string[] observation = { "Совершение должником сделок с имуществом с письменного согласия ВУ",
                                     "Требования, предъявленные в АС, о признании недействительности сделок",
                                     "Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества",
                                     "Ходатайства в АС об отстранении руководителя должника от должности",
                                     "Иные меры"};
                string[] liquidationProceedings ={"Требования, предъявляемые в АС, о признании недействительности сделок",
                                     "Заявленные отказы от исполнения договоров и иных сделок",
                                     "Выявление и истребование имущества должника, находящегося во владении у третьих лиц", "Иные меры"
                                    };
                string[] realizationOfTheProperty = { "Требования, предъявляемые в АС, о признании недействительности сделок", 
                                                      "Ведение в судах дел по имуществу гражданина",
                                                      "Иные меры" };

                string[] debtRestructuring = { "Совершение должником сделок с имуществом с письменного согласия ФУ", "Требования, предъявляемые в АС, о признании недействительности сделок", "Участие ФУ в качестве третьего лица, на стороне должника",
                                     "Ходатайства о принятии мер по обеспечению сохранности имущества",
                                     "Иные меры" };
                string[] externalControl = { "Требования, предъявляемые в АС, о признании недействительности сделок", "Отказ от исполнения сделок должника", "Иные меры" };

                string[] lackingDebtor = { "Требования, предъявляемые в АС, о признании недействительности сделок",
                                     "Заявленные отказы от исполнения договоров и иных сделок",
                                     "Выявление и истребование имущества должника, находящегося во владении у третьих лиц", "Иные меры"
                                    };

                // The match is an exact, case-sensitive string comparison on the procedure name.
                // Any other value, including null, falls to default and gives null, which
                // GetMeasuresInfo turns into an empty group list.
                switch (procType)
                {
                    case ("Наблюдение"):
                        return observation;
                    case ("Конкурсное производство"):
                        return liquidationProceedings;
                    case ("Реализация имущества"):
                        return realizationOfTheProperty;
                    case ("Реструктуризация долгов"):
                        return debtRestructuring;
                    case ("Внешнее управление"):
                        return externalControl;
                    case ("Отсутствующий должник"):
                        return lackingDebtor;
                    default:
                        return null;
                }
            }


            //Заполняем меры данными из исходящих/входящих документов
            public static List<Мера> GetMeasuresFromDocuments(ManagerProcedureDS.ManagerProcedureRow procedureInfo)
            {
                // The period starts at proc_start_resolute when that column has a value and at
                // procedure_start otherwise. For example, when the resolution date is null,
                // procedure_start is used.
                DateTime procedureStart = new DateTime();

                if (procedureInfo.Isproc_start_resoluteNull())
                {
                    procedureStart = procedureInfo.procedure_start;
                }
                else
                {
                    procedureStart = procedureInfo.proc_start_resolute;
                }

                // Outgoing mail is fetched for the period from the start date chosen above up to
                // the current moment. Documents sent earlier than the start do not become
                // measures.
                MailOutDS mailOut = MailOutBO.GetByManProcIdAndDatePeriodAndIncludeReport(procedureInfo.manproc_id, procedureStart, DateTime.Now, true);
                MailDS mailIn = MailInBO.GetByManProcIdAndIncludeReport(procedureInfo.manproc_id, true);
                List<Мера> measuresFromDocs = new List<Мера>();
                // When there is no outgoing mail, the method returns an empty list, not null.
                if (mailOut.MailOut.Count > 0)
                {
                    foreach (MailOut mailRow in mailOut.MailOut.Rows)
                    {
                        string prApplyDate;
                        string prApplyName;

                        // The date is filled only when send_date is set. The report text is
                        // trimmed only in that branch; an unsent document keeps report_string as
                        // it is, with its date null.
                        if (mailRow.Issend_dateNull())
                        {
                            prApplyDate = null;
                            prApplyName = mailRow.report_string;
                        }
                        else
                        {
                            prApplyDate = XMLModelDateHelper.GetDateString(mailRow.send_date);
                            prApplyName = mailRow.report_string.Trim();
                        }

                        string resultDate = null;
                        string resultName = null;

                        Guid mailOutId = mailRow.mail_id;
                        // Replies are the incoming mail rows of the same procedure that are linked
                        // to this outgoing mail id. One query is made per outgoing row.
                        MailDS measureResult = MailInBO.GetByManProcIDIncludeReportAndReplyId(procedureInfo.manproc_id, true, mailOutId);
                        if (measureResult.MailIn.Count > 0)
                        {
                            foreach (MailIn m in measureResult.MailIn.Rows)
                            {
                                if (string.IsNullOrEmpty(resultName))
                                    resultName += "; ";

                                // Each reply with include_report set overwrites the previous one,
                                // so the last such row in row order supplies the result text and
                                // date. A null report_string or receipt_date becomes null rather
                                // than throwing.
                                if (m.include_report)
                                {
                                    resultName = m.Isreport_stringNull() ? null : m.report_string;
                                    resultDate = m.Isreceipt_dateNull() ? null : XMLModelDateHelper.GetDateString(m.receipt_date);
                                }
                            }
                        }

                        // One Мера is added for every outgoing row, whether or not a reply exists.
                        // The list keeps the row order of the outgoing mail query.
                        Мера singleMeasure = new Мера
                        {
                            Предпринято = new Результат
                            {
                                Текстом = prApplyName,
                                Дата = prApplyDate
                            },
                            Результат = new Результат
                            {
                                Текстом = resultName,
                                Дата = resultDate
                            }
                        };
                        measuresFromDocs.Add(singleMeasure);
                    }
                }

                return measuresFromDocs;
            }

            //Заполняем группы мер
            public List<Группа_мер> GetMeasuresInfo(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow procedureInfo)
            {
                // p_name is the string matched against the procedure types in MeasuresType.
                string procType = procedureInfo.p_name;

                string[] measuresType = MeasuresType(procType);
                List<Группа_мер> measuresGroups = new List<Группа_мер>();

                // The JSON is parsed once, before the group loop, and the same list is scanned for
                // every group. It is read before the type check, so it is parsed even when no
                // groups come back.
                var measureByJsonList = new JavaScriptSerializer().Deserialize<List<MeasuresJson>>(procedureInfo.measure);

                // An unknown procedure type yields an empty list with no groups at all.
                if (measuresType == null)
                    return measuresGroups;

                foreach (string grName in measuresType)
                {
                    List<Мера> measureList = new List<Мера>(); //Список мер, относящихся к группе

                    //Из JSON
                    if (measureByJsonList != null && measureByJsonList.Count > 0)
                    {
                        // An entry goes into a group only when ВидМеры equals the group name
                        // exactly. An entry whose kind matches no name in the list for this
                        // procedure type appears in no group.
                        foreach (MeasuresJson singleMeasure in measureByJsonList)
                        {
                            if (singleMeasure.ВидМеры == grName)
                            {
                                Мера новаяМера = new Мера
                                {
                                    Предпринято = new Результат
                                    {
                                        Текстом = singleMeasure.ПринятаяМера,
                                        Дата = singleMeasure.ДатаПринятойМеры
                                    },
                                    Результат = new Результат
                                    {
                                        Текстом = singleMeasure.Результат,
                                        Дата = singleMeasure.ДатаПринятойМеры
                                    }
                                };
                                // JSON entries keep their order in the stored list within each
                                // group.
                                measureList.Add(новаяМера);
                            }
                        }
                    }

                    // Document measures are appended after the JSON entries of this group. Since
                    // each list holds "Иные меры" once, the mail queries run once per call.
                    if (grName == "Иные меры")
                    {
                        //Добавляем меры из исходящих документов
                        List<Мера> fromMailOut = GetMeasuresFromDocuments(procedureInfo);
                        measureList.AddRange(fromMailOut.ToList()); 
                    }

                    // A group is created even when measureList is empty, so every name from
                    // MeasuresType appears in the output, possibly with an empty array.
                    Группа_мер newMeasureGroup = new Группа_мер
                    {
                        Наименование = grName,
                        Меры_в_группе = measureList.ToArray()
                    };

                    measuresGroups.Add(newMeasureGroup);

                }

                // Groups come back in the order of the MeasuresType array for the procedure type.
                return measuresGroups;
            }
        }
    }
