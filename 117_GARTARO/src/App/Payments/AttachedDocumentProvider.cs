/*
 * Produces the numbered list of attached documents for a personal manager report. Each public
 * entry point first returns the list saved as JSON on the procedure row, if there is one.
 * Otherwise it resolves the procedure's short type name and returns a fixed template: "рд" gets a
 * seven-item list that mentions the debtor, "ри" and "уд" share a nine-item list, and any other
 * type throws. GetAttachedDocumentsById blanks the saved JSON on the freshly loaded row, so it
 * always returns a template. The mail helper numbers incoming and outgoing letters after any
 * existing entries.
 */
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.DataCollect;
using GARTARO.ReportPreviewPersonal.Report.Models;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Payments
{
    internal class AttachedDocumentProvider
    {
        /// <summary>
        /// Works from a procedure row. The procedure type comes from a DBCommon lookup by
        /// procedure_id, so this path queries the type even when the caller already knows it.
        /// </summary>
        public static ПриложенныйДокумент[] GetAttachedDocuments(ManagerProcedureDS.ManagerProcedureRow procedureRow, DateTime dateReport)
        {
            // Both checks matter. Reading the typed column while it is DB-null would throw, and an
            // empty string means nothing was saved, so either case falls through to the template.
            if (!procedureRow.Isattached_report_docs_personalNull() && !string.IsNullOrEmpty(procedureRow.attached_report_docs_personal))
                return JsonConvert.DeserializeObject<List<ПриложенныйДокумент>>(procedureRow.attached_report_docs_personal).ToArray();

            // The full type is reduced to a short name such as "рд", and the switch below compares
            // against that.
            var procType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureRow.procedure_id, null));
            // DebtorData is collected before the switch, so any failure while collecting it
            // surfaces for every procedure type.
            var debtor = DebtorData.Collect(procedureRow);

            var applicationDocs = new List<ПриложенныйДокумент>();

            // Lowercasing makes the match ignore case, so "РД" also selects the restructuring
            // list.
            switch (procType.ToLower())
            {
                case "рд":
                    applicationDocs = BuildApplicationDocsForPocessReorganization(debtor).ToList();
                    break;
                // "ри" has no body and falls through, so "ри" and "уд" get the same nine-item
                // list.
                case "ри":
                case "уд":
                    applicationDocs = BuildApplicationDocsForBankruptcy().ToList();
                    break;
                default:
                    // An unrecognized type fails loudly with the short name in the message instead
                    // of producing an empty attachment list.
                    throw new Exception($"Неизвестный тип процедуры: {procType}");
            }

            return applicationDocs.ToArray();
        }

        /// <summary>
        /// Same decision as GetAttachedDocuments, but it reads the row and procedure type already
        /// held in the buffer instead of querying the type by procedure_id.
        /// </summary>
        public static ПриложенныйДокумент[] GetAttachedDocumentsFromBuffer(ManagerReportPreviewDataBuffer dataBuffer, DateTime dateReport)
        {
            if (!dataBuffer.ManagerProcedureRow.Isattached_report_docs_personalNull() && !string.IsNullOrEmpty(dataBuffer.ManagerProcedureRow.attached_report_docs_personal))
                return JsonConvert.DeserializeObject<List<ПриложенныйДокумент>>(dataBuffer.ManagerProcedureRow.attached_report_docs_personal).ToArray();

            // Takes the type from the buffer, so the result depends on the buffer's
            // ManagerProcedureType and the row's procedure_id is not consulted.
            var procType = DBCommon.GetShortCurrentProcedureName(dataBuffer.ManagerProcedureType);
            var debtor = DebtorData.Collect(dataBuffer);
            var applicationDocs = new List<ПриложенныйДокумент>();

            switch (procType.ToLower())
            {
                case "рд":
                    applicationDocs = BuildApplicationDocsForPocessReorganization(debtor).ToList();
                    break;
                case "ри":
                case "уд":
                    applicationDocs = BuildApplicationDocsForBankruptcy().ToList();
                    break;
                default:
                    throw new Exception($"Неизвестный тип процедуры: {procType}");
            }

            return applicationDocs.ToArray();
        }

        /// <summary>
        /// Appends one entry per incoming letter and then per outgoing letter, each dated on or
        /// before dateReport, continuing the existing numbering. For example, with 9 existing
        /// entries, 2 qualifying incoming and 1 outgoing letter, the new entries get numbers 10, 11
        /// and 12.
        /// </summary>
        private static void AddMailDocsToApplicationDocs(List<ПриложенныйДокумент> documents,
            MailDS mailIn,
            MailOutDS mailOut,
            DateTime dateReport)
        {
            // This assumes the existing entries are numbered 1 to Count, so the first new entry
            // gets Count + 1.
            var num = documents.Count + 1;

            if (mailIn != null && mailIn.MailIn.Any())
            {
                foreach (var mailInRow in mailIn.MailIn)
                {
                    // The comparison uses the full DateTime, so a letter received later on the
                    // same day as dateReport's time is skipped. A skipped letter uses no number,
                    // which keeps the numbering contiguous.
                    if (mailInRow.receipt_date > dateReport) continue;

                    var item = new ПриложенныйДокумент()
                    {
                        Номер_по_порядку = num,
                        Наименование = $"{mailInRow.document_name}, получено {mailInRow.receipt_date:dd.MM.yyyy}"
                    };

                    documents.Add(item);

                    num++;
                }
            }

            // Outgoing letters reuse the same counter, so they always follow every incoming entry
            // rather than being interleaved by date.
            if (mailOut != null && mailOut.MailOut.Any())
            {
                foreach (var mailOutRow in mailOut.MailOut)
                {
                    if (mailOutRow.send_date > dateReport) continue;

                    var item = new ПриложенныйДокумент()
                    {
                        Номер_по_порядку = num,
                        Наименование = $"{mailOutRow.document_name}, отправлено {mailOutRow.send_date:dd.MM.yyyy}"
                    };

                    documents.Add(item);

                    num++;
                }
            }
        }

        /// <summary>
        /// Loads the procedure by id and requires at least one row, because index 0 throws on an
        /// empty table.
        /// </summary>
        public static ПриложенныйДокумент[] GetAttachedDocumentsById(Guid manProcId, DateTime dateReport)
        {
            var managerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId);
            // Clearing the saved JSON on this in-memory row forces GetAttachedDocuments onto the
            // template branch. The shown code does not write this change back.
            managerProcedureDS.ManagerProcedure[0].attached_report_docs_personal = string.Empty;

            return GetAttachedDocuments(managerProcedureDS.ManagerProcedure[0], dateReport);
        }

        /// <summary>
        /// The debtor is read only for debtor.НаименованиеРод in the first sub-item of item 7.
        /// </summary>
        private static ПриложенныйДокумент[] BuildApplicationDocsForPocessReorganization(Должник debtor)
        {
            return new List<ПриложенныйДокумент>()
            {
                new ПриложенныйДокумент()
                {
                    // The numbers are written by hand from 1 to 7, so inserting an item means
                    // renumbering the ones after it. Sub-items carry no numbers.
                    Номер_по_порядку = 1,
                    Наименование = $"Реестр требований кредиторов на дату составления отчета."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 2,
                    Наименование = "Документы, подтверждающие погашение требований кредиторов."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 3,
                    Наименование = "Документы о надлежащем уведомлении кредиторов о введении в отношении должника процедуры реструктуризации долгов гражданина."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 4,
                    Наименование = "Документ, содержащий анализ финансового состояния гражданина."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 5,
                    Наименование = "Заключение о наличии признаков преднамеренного и фиктивного банкротства."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 6,
                    Наименование = "Документы, подтверждающие расходы на проведение процедуры реструктуризации долгов гражданина."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 7,
                    Наименование = "Иные документы, свидетельствующие о выполнении финансовым управляющим своих обязанностей и реализации им своих прав, в том числе:",
                    Дополнения_к_документу = new List<Дополнение_к_документу>()
                    {
                        new Дополнение_к_документу()
                        {
                            // The debtor's НаименованиеРод is interpolated into the sentence as
                            // is.
                            Наименование = $"копия опубликованного объявления о введении в отношении {debtor.НаименованиеРод} процедуры реструктуризации долгов;"
                        },
                        new Дополнение_к_документу()
                        {
                            Наименование = "копии судебных актов о признании недействительными решений и сделок или о применении последствий недействительности ничтожной сделки по заявлению финансового управляющего;"
                        },

                        new Дополнение_к_документу()
                        {
                            Наименование = $"и другие документы по усмотрению арбитражного управляющего."
                        }
                    }
                }
            }.ToArray();
        }

        /// <summary>
        /// Takes no input, so every "ри" and "уд" procedure gets the same nine items.
        /// </summary>
        private static ПриложенныйДокумент[] BuildApplicationDocsForBankruptcy()
        {
            return new List<ПриложенныйДокумент>()
            {
                new ПриложенныйДокумент()
                {
                    // As in the restructuring list, the numbers 1 to 9 are hard-coded and must
                    // stay in sequence by hand.
                    Номер_по_порядку = 1,
                    Наименование = $"Реестр требований кредиторов на дату составления отчета с указанием размера погашенных и непогашенных требований кредиторов."
                },

                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 2,
                    Наименование = "Документы, подтверждающие погашение требований кредиторов."
                },

                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 3,
                    Наименование = "Документы о надлежащем уведомлении кредиторов о признании гражданина банкротом и введении реализации имущества гражданина."
                },

                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 4,
                    Наименование = "Документы, подтверждающие продажу имущества должника (договоры купли-продажи, иные документы)."
                },

                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 5,
                    Наименование = "Документ, содержащий анализ финансового состояния должника."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 6,
                    Наименование = "Заключение о наличии признаков преднамеренного и фиктивного банкротства."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 7,
                    Наименование = "Банковские выписки по операциям на счетах должника на дату составления отчета."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 8,
                    Наименование = "Документы, подтверждающие расходы на проведение процедуры реализации имущества гражданина."
                },
                new ПриложенныйДокумент()
                {
                    Номер_по_порядку = 9,
                    Наименование = "Иные документы."
                }
            }.ToArray();
        }
    }
}
