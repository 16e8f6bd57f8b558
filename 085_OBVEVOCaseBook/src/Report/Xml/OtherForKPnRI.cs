/*
 * Gathers report data for one procedure: outgoing payments, incoming transfers, debts owed to the
 * debtor, the debtor's workers, subsidiary-liability claims and a detailed receivables table for a
 * preview. Each public method loads its own records through the data-layer BO classes by procedure
 * or debtor id. It then maps the rows into report model objects, turning null columns into null or
 * default values. The receivables method also parses several JSON columns per debt row through the
 * private Parse helpers. It can append receivable items from a personal-property store, and it
 * finishes with SetPercent and GetPercentsCount, which give every row its share of the total debt.
 * Apart from two status constants and a logger, the class holds no state.
 */
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Domain;
using GARTARO.Domain.DebtorDebt;
using log4net;
using Newtonsoft.Json;
using OBVEVO.CaseBook.DatamartExport.Xml.Models.PersonalProperty;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web.Script.Serialization;
using PersonalPropertyController = GARTARO.PersonalProperty.Core.PersonalPropertyController;
using PersonalPropertyGroupsHelper = GARTARO.PersonalProperty.Core.PersonalPropertyGroupsHelper;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class OtherForKPnRI
    {
        /// <summary>
        /// These are the receivable status values for which an item's sale value counts as paid in
        /// GetDebtorDebtForPreview. They are compared with the JSON value through object Equals.
        /// </summary>
        private const string AccountsReceivableStatus1 = "1";
        private const string AccountsReceivableStatus3 = "3";

	    private static readonly ILog logger = LogManager.GetLogger(typeof(OtherForKPnRI));
        #region УТП № 3

        /// <summary>
        /// Returns outgoing living-wage payments, oldest first, each with a positive amount and its
        /// date. Errors never reach the caller. A failing row is logged and skipped. A failure
        /// while loading or ordering is logged, and whatever was collected so far is returned,
        /// possibly an empty list.
        /// </summary>
        public List<Payment> GetPayments(Guid manProdId)
        {
            var payments = new List<Payment>();
            try
            {
                var outcomeForManProcId = AccountTransactionBO.GetOutcomeForManProcIdLivingWage(manProdId);

                if (outcomeForManProcId.AccountTransaction.Count == 0)
                    return payments;

                // Rows without a payment date sort first as DateTime.MinValue. Reading the typed
                // payment_date on such a row then throws, so the inner catch logs it and the loop
                // goes on.
                foreach (var transactionRow in outcomeForManProcId.AccountTransaction.OrderBy(x => x.Ispayment_dateNull() ? DateTime.MinValue : x.payment_date))
                {
                    try
                    {
                        var payment = new Payment
                        {
                            Amount = Math.Abs(transactionRow.amount),
                            Date = transactionRow.payment_date
                        };
                        payments.Add(payment);
                    }
                    catch (Exception ex)
                    {
                        logger.ErrorFormat("Ошибка при получении выплаты: {0}", ex);
                    }
                }
            }
            catch (Exception ex)
            {
                logger.ErrorFormat("Ошибка при получении списка выплат: {0}", ex);
            }

            return payments;
        }

        /// <summary>
        /// Lists every income across all accounts of the procedure, grouped by account in the order
        /// the accounts are returned; a null payer, date or amount becomes a null field.
        /// </summary>
        public List<Поступление> GetAccountTransactionsInfo(Guid manprocId)
        {
            var list = new List<Поступление>();

            var resultAccTr = AccountBO.GetAll(manprocId);
            foreach (AccountDS.AccountRow rowAcc in resultAccTr.Account)
            {
                var dataset = AccountTransactionBO.GetIncome(manprocId, rowAcc.account_id, null, null);
                foreach (InternalDS.AccountingIncomeRow row in dataset.AccountingIncome)
                {
                    var item = new Поступление()
                    {
                        Источник = !row.IspayerNull() ? row.payer : null,
                        Дата = !row.Ispayment_dateNull() ? XMLModelDateHelper.GetDateString(row.payment_date) : null,
                        Сумма = !row.IsamountNull() ? Convert.ToString(row.amount) : null
                    };
                    list.Add(item);
                }
            }

            return list;
        }

        /// <summary>
        /// The preview variant uses only the first account in the current settlement accounts group
        /// and only confirmed incoming transfers on it. With no such account the list is empty.
        /// </summary>
        public List<Поступление> GetAccountTransactionsInfoForPreview(Guid manprocId)
        {
            var list = new List<Поступление>();
            var accounts = AccountBO.GetByGroupAndManprocId(manprocId, AccountingGroupsEnum.ТекущиеРасчетныеСчета);
            if (accounts.Account.Count > 0)
            {
                var dataset = AccountTransactionBO.GetIncomesTransferIsConfirmed(manprocId, accounts.Account[0].account_id);
                // Ordering by a nullable date puts undated rows before dated ones, because the
                // default comparer ranks null lowest.
                foreach (var row in dataset.AccountingAll.OrderBy(x => x.Ispayment_dateNull() ? (DateTime?)null : x.payment_date))
                {
                    var source = string.Empty;
                    // The source is the trimmed category, with the payer appended when present and
                    // different. For example, category "A" and payer "B" give "A - B", while a
                    // payer equal to "A" leaves "A". With no category the source stays empty even
                    // if a payer is set.
                    if (!row.IscategoryNull())
                    {
                        source = row.category.Trim();
                        if (!row.IspayerNull() && row.payer.Length != 0 && source != row.payer.Trim())
                            source = string.Format("{0} - {1}", source, row.payer.Trim());
                    }

                    var item = new Поступление()
                    {
                        Источник = source,
                        Дата = !row.Ispayment_dateNull() ? XMLModelDateHelper.GetDateString(row.payment_date) : null,
                        Сумма = !row.IsamountNull() ? Convert.ToString(row.amount) : null
                    };
                    list.Add(item);
                }
            }

            return list;
        }

        #endregion

        #region УТП № 4

        //Информация о задолженностях должников
        public List<Задолженность> GetDeptorsDebt(Guid manprocId)
        {
            var debt = new List<Задолженность>();
            // Maps every debt row of the procedure to a debtor with name and INN plus claimed and
            // recovered sums. It passes an empty filter string, unlike the "in_report" filter the
            // preview method uses. The share of total debt is left null here, because only the
            // preview method computes shares.
            var result = DeptorDebtsBO.GetFiltered(manprocId, "");
            foreach (DeptorsDebtDS.DeptorsDebtRow row in result.DeptorsDebt)
            {
                var item = new Задолженность
                {
                    Дебитор = new Дебитор()
                        {
                            Наименование = !row.IsDebitorNameNull() ? row.DebitorName : null,
                            ИНН = !row.IsinnNull() ? row.inn : null

                        },
                    Предьявлена = new Предьявлена()
                        {
                            Сумма = !row.IsSummNull() ? Convert.ToString(row.Summ) : null,
                            Доля_в_общей_задолженности = null,
                            Получено_от_взыскания = !row.IsExactSummNull() ? Convert.ToString(row.ExactSumm) : null
                        }
                };
                debt.Add(item);
            }

            return debt;
        }

        #endregion

        #region УТП № 6

        /// <summary>
        /// Splits the debtor's workers into working and fired lists and adds the dismissal-notice
        /// date from the debtor record. A worker counts as fired only when order_number equals "1";
        /// neither the fired flag nor the procedure period is consulted. Any exception is logged
        /// and written to the console, and a Работники whose three fields are all null is returned.
        /// </summary>
        public Работники GetWorkersInfo(Guid deptorId)
        {
            var listWorking = new List<Работник>();
            var listFired = new List<Работник>();

            try
            {
                var resultWorker = WorkerBO.GetByDeptorId(deptorId);
                foreach (WorkerDS.WorkerRow row in resultWorker.Worker)
                {
                    var fullname = row.lastname;
                    var middlename = !row.IsmiddlenameNull() ? " " + row.middlename : null;
                    var name = row.firstname;

                    // The name is last, first, then middle with its own leading space. Parts L, F
                    // and M give "L F M"; with no middle name the result is "L F" with no trailing
                    // space.
                    var worker = new Работник
                    {
                        ФИО = fullname + " " + name + middlename,
                        Должность = row.position,
                        Дата_приказа_об_увольнении = !row.Isorder_dateNull() ? XMLModelDateHelper.GetDateString(row.order_date) : null
                    };
                    if (row.order_number == "1")
                    {
                        listFired.Add(worker);
                    }
                    else
                    {
                        listWorking.Add(worker);
                    }
                }
                var resultDeptor = DataExchangeDeptorBO.GetById(deptorId);
                var deptor = resultDeptor.Deptor.Count > 0 ? resultDeptor.Deptor[0] : null;
                // A missing debtor record and a missing date both give null.
                var dateDismiss = (deptor != null && !deptor.Isdate_dismissal_workersNull())
                    ? XMLModelDateHelper.GetDateString((DateTime)deptor.date_dismissal_workers)
                    : null;

                var result = new Работники
                {
                    Дата_уведомления = dateDismiss,
                    Работающие = listWorking.ToArray(),
                    Уволенные = listFired.ToArray()
                };
                return result;
            }
            catch (Exception ex)
            {
                logger.Error("Ошибка при получении списка работников.", ex);
                Console.WriteLine(
                    $"Ошибка при получении списка работников. Возможно отсутствуют соответствующие значения");
                var res = new Работники
                {
                    Дата_уведомления = null,
                    Работающие = null,
                    Уволенные = null
                };
                return res;
            }
        }


        /// <summary>
        /// This preview variant sorts workers by the procedure's period instead of order_number. It
        /// formats dates as long dates in the current culture and prints a blank line of
        /// underscores when no notice date exists. It has no catch, so a missing procedure record
        /// or any data error reaches the caller.
        /// </summary>
        public Работники GetWorkersInfoForPreview(Guid deptorId, Guid manprocId)
        {
            var listWorking = new List<Работник>();
            var listFired = new List<Работник>();

            var managerProcedure = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure[0];
            // The period starts at the resolution start date when set, otherwise at
            // procedure_start. It ends at the continuation date when set, otherwise at
            // procedure_finish. With start S and continuation C, a worker fired between S and C
            // counts as fired, while one fired after C is listed as working.
            var dateStart = managerProcedure.Isproc_start_resoluteNull() ? managerProcedure.procedure_start : managerProcedure.proc_start_resolute;

            var dateFinish = managerProcedure.Isprocedure_continueNull()
                ? managerProcedure.procedure_finish
                : managerProcedure.procedure_continue;

            var resultWorker = WorkerBO.GetByDeptorId(deptorId);
            var workers = resultWorker.Worker.ToList();
            foreach (var row in workers)
            {

                // Each missing name part becomes an empty string before joining, and the result is
                // trimmed so missing outer parts leave no edge spaces.
                var fio = string.Format("{0} {1} {2}", !row.IslastnameNull() ? row.lastname : "", !row.IsfirstnameNull() ? row.firstname : "", !row.IsmiddlenameNull() ? row.middlename : "").Trim();

                var worker = new Работник
                {
                    ФИО = fio,
                    Должность = row.position,
                    Дата_приказа_об_увольнении = !row.Isorder_dateNull() ? row.order_date.ToString("D") : null
                };

                // Fired inside the period counts as fired. Fired after the period counts as still
                // working with its order date cleared. Fired before the start, or with no
                // order date, is left out entirely.
                if (row.fired && !row.Isorder_dateNull() && (row.order_date >= dateStart && row.order_date <= dateFinish))
                {
                    listFired.Add(worker);
                }
                else if (!row.fired ||
                        (row.fired && !row.Isorder_dateNull() && row.order_date >= dateStart))
                {
                    // Clearing the date means a dismissal after the period does not show in the
                    // working list.
                    worker.Дата_приказа_об_увольнении = null;
                    listWorking.Add(worker);
                }
            }

            var resultDeptor = DataExchangeDeptorBO.GetById(deptorId);
            var deptor = resultDeptor.Deptor.Count > 0 ? resultDeptor.Deptor[0] : null;
            var dateDismiss = deptor != null && !deptor.Isdate_dismissal_workersNull() ? deptor.date_dismissal_workers.ToString("D") : "________________.";

            var result = new Работники
            {
                Дата_уведомления = dateDismiss,
                Работающие = listWorking.ToArray(),
                Уволенные = listFired.ToArray()
            };
            return result;
        }

        #endregion

        #region УТП № 7

        /// <summary>
        /// Reads subsidiary-liability claims from the procedure's JSON column. A null or empty
        /// column, a JSON null or an empty array all give an empty list. Fields are copied one to
        /// one without parsing.
        /// </summary>
        public List<Субсидиарка> GetSubsidiaryInfo(ManagerProcedureDS.ManagerProcedureRow procedureInfo)
        {
            var subsidiary = new List<Субсидиарка>();
            if (procedureInfo.IssubsidiaryNull() || string.IsNullOrEmpty(procedureInfo.subsidiary))
                return subsidiary;
            var oJS = new JavaScriptSerializer();
            // JavaScriptSerializer binds by property name, so the JSON keys must match
            // SubsidiaryJson's property names.
            var data = oJS.Deserialize<List<SubsidiaryJson>>(procedureInfo.subsidiary);
            if (data != null && data.Count > 0)
            {
                foreach (var row in data)
                {
                    var item = new Субсидиарка
                    {
                        Лицо = row.ПривлечённыеЛица,
                        Дата_требований = row.ДатаТребований,
                        Сумма_требований = row.СуммаТребований,
                        Результат = row.Результат
                    };

                    subsidiary.Add(item);
                }
            }

            return subsidiary;
        }

        #endregion

        #region Отчет ПресРК-31


        /// <summary>
        /// Builds the receivables table for a preview report. Every debt row returned for the
        /// "in_report" filter comes first, in returned order, with its sums and parsed claim,
        /// court, enforcement, bankruptcy, deduction and sale details. For physical-person debtors,
        /// unsold receivable items follow. All rows then receive their share of the total debt.
        /// </summary>
        public List<DebtorDebtInfo> GetDebtorDebtForPreview(Guid manprocId, bool isPhysical)
        {
            var list = new List<DebtorDebtInfo>();

            var deptorsDebt = DeptorDebtsBO.GetFiltered(manprocId, "in_report").DeptorsDebt;
            foreach (var debt in deptorsDebt)
            {
                var info = new DebtorDebtInfo();
                info.IsPersonalItem = false;
                info.DebtorName = debt.DebitorName;
                // Null sums default to 0 so the addition below always has numbers.
                info.DebtorINN = debt.IsinnNull() ? string.Empty : debt.inn;
                info.DebtSum = debt.IsSummNull() ? 0 : debt.Summ;
                info.RepaidSum = debt.Issum_repaid_debtorNull() ? 0 : debt.sum_repaid_debtor;
                info.ExactSum = debt.IsExactSummNull() ? 0 : debt.ExactSumm;

                info.DebtSaleInfo = ParseDebtSaleInfo(debt);
                // A sale counts toward paid only when sale info exists and IsSold is true. Repaid
                // 100, exact 50 and a completed sale of 30 give PaidSum 180; with IsSold false it
                // stays 150.
                double soldSum = (info.DebtSaleInfo?.IsSold ?? false) ? info.DebtSaleInfo.SoldSum : 0;

                info.PaidSum = info.RepaidSum + info.ExactSum + soldSum;

                info.DebtPretenzionInfo = ParseDebtPretenzionInfo(debt);
                info.DebtCourtInfo = ParseCourtInfo(debt);
                info.DebtExecutiveDocumentInfo = ParseDebtExecutiveDocumentInfo(debt);
                info.DebtDebitorBankruptcyInfo = ParseDebtDebitorBankruptcyInfo(debt);
                info.DebtDeductList = ParseDebtDeductInfo(debt);

                info.Notes = debt.IscommentNull() ? string.Empty : debt.comment;

                list.Add(info);
            }

            // Receivable items from the personal-property store are added only when
            // object_not_sale is true. They carry a name, cost as DebtSum, sale value as PaidSum
            // and an optional description; every parsed detail is left unset.
            if (isPhysical)
            {
                IPersonalPropertyController controller = new PersonalPropertyController(DB.g_Connection);
                IList<PersonalPropertyItem> accountsReceivableItems = controller.GetPersonalPropertyListByGroup(manprocId, PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP);
                foreach (var accountsReceivableItem in accountsReceivableItems)
                {
                    // ItemInfo is a free-form JSON object. Each key is checked for presence before
                    // use, and a number that is present but does not parse leaves its value at 0.
                    var map = JsonConvert.DeserializeObject<Dictionary<string, object>>(accountsReceivableItem.ItemInfo);

                    if (map.ContainsKey("object_not_sale") && Convert.ToBoolean(map["object_not_sale"]))
                    {
                        string name = string.Empty;
                        double cost = 0;
                        double objectSaleValue = 0;
                        string description = string.Empty;

                        if (map.ContainsKey("name") && !string.IsNullOrEmpty(map["name"].ToString()))
                        {
                            name = map["name"].ToString();
                        }
                        if (map.ContainsKey("cost") && !string.IsNullOrEmpty(map["cost"].ToString()))
                        {
                            double.TryParse(map["cost"].ToString(), out cost);
                        }
                        // The sale value is read only for status "1" or "3"; any other status
                        // leaves PaidSum at 0.
                        if (map.ContainsKey("accounts_receivable_status") && (map["accounts_receivable_status"].Equals(AccountsReceivableStatus1) || map["accounts_receivable_status"].Equals(AccountsReceivableStatus3)))
                        {
                            if (map.ContainsKey("object_sale_value") && !string.IsNullOrEmpty(map["object_sale_value"].ToString()))
                                double.TryParse(map["object_sale_value"].ToString(), out objectSaleValue);
                        }
                        if (map.ContainsKey("show_description") && Convert.ToBoolean(map["show_description"]))
                        {
                            if (map.ContainsKey("description") && !string.IsNullOrEmpty(map["description"].ToString()))
                            {
                                description = map["description"].ToString();
                            }
                        }

                        var info = new DebtorDebtInfo();
                        info.IsPersonalItem = true;
                        info.DebtorName = name;
                        info.DebtSum = cost;
                        info.PaidSum = objectSaleValue;
                        info.Notes = description;
                        list.Add(info);
                    }
                }
            }

            // The total includes the appended personal items, so their cost affects every row's
            // percent.
            var sum = list.Sum(x => x.DebtSum);
            SetPercent(list, sum);

            return list;
        }

        /// <summary>
        /// Runs in two passes. The first pass finds the number of decimals needed to keep the
        /// smallest non-zero share visible, with a minimum of 3. The second pass formats every row
        /// with that shared precision, and the format drops trailing zeros. For example, 25 of 100
        /// prints "25%" and 1 of 3 prints "33.333%".
        /// </summary>
        private void SetPercent(List<DebtorDebtInfo> list, double sum)
        {
            int percentsCount = 3;

            foreach (var row in list)
            {
                double value = Convert.ToDouble(row.DebtSum);
                double percent = (value / sum) * 100;
                var count = GetPercentsCount(percent);
                if (count > percentsCount)
                    percentsCount = count;
            }

            foreach (var row in list)
            {
                double value = Convert.ToDouble(row.DebtSum);
                double percent = (value / sum) * 100;
                row.Percent = $"{Math.Round(percent, percentsCount):0.#########}%";
            }
        }

        /// <summary>
        /// Returns the smallest decimal count from 3 upward at which rounding leaves the value
        /// non-zero, and returns 3 for zero. For example, 0.0004 rounds to 0 at 3 places and to
        /// 0.0004 at 4 places, so the result is 4. A value still zero at 9 places falls back to 3
        /// and prints as "0%".
        /// </summary>
        private int GetPercentsCount(double param)
        {
            if (param == 0)
                return 3;

            int count = 3;
            while (Math.Round(param, count) == 0)
            {
                if (count == 9)
                    return 3;

                count++;
            }

            return count;
        }

        /// <summary>
        /// Returns null when the column is null or empty. Otherwise a text date that parses with
        /// the current culture is kept with its time removed, and one that does not parse becomes
        /// null. An approved sum that does not parse becomes 0, because TryParse sets its output to
        /// 0 on failure.
        /// </summary>
        private DebtPretenzionInfo ParseDebtPretenzionInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdebt_pretenzionNull() || string.IsNullOrEmpty(debt.debt_pretenzion))
            {
                return null;
            }

            var result = new DebtPretenzionInfo();

            // Malformed JSON makes DeserializeObject throw, and nothing here catches it, so the
            // exception leaves GetDebtorDebtForPreview.
            var data = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(debt.debt_pretenzion);

            result.IsSend = data.IsSend;
            result.IsAnswerReceived = data.IsAnswerReceived;
            if (DateTime.TryParse(data.SendDate, out DateTime sendDate))
                result.SendDate = sendDate.Date;
            else
                result.SendDate = null;

            if (DateTime.TryParse(data.AnswerReceivedDate, out DateTime answerReceivedDate))
                result.AnswerReceivedDate = answerReceivedDate.Date;
            else
                result.AnswerReceivedDate = null;

            double.TryParse(data.ApprovedSumm, out double approvedSumm);
            result.ApprovedSumm = approvedSumm;

            result.Notes = data.Notes;

            return result;
        }

        /// <summary>
        /// Uses the same null and parse rules as the claim parser; the hearing time is parsed
        /// separately as a TimeSpan and kept apart from the hearing date.
        /// </summary>
        private DebtCourtInfo ParseCourtInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdebt_courtNull() || string.IsNullOrEmpty(debt.debt_court))
            {
                return null;
            }

            var result = new DebtCourtInfo();

            var data = JsonConvert.DeserializeObject<DebtCourtData>(debt.debt_court);

            result.IsSend = data.IsSend;
            result.IsCourtHearingScheduled = data.IsCourtHearingScheduled;
            if (DateTime.TryParse(data.SendDate, out DateTime sendDate))
                result.SendDate = sendDate.Date;
            else
                result.SendDate = null;

            if (DateTime.TryParse(data.CourtHearingDate, out DateTime courtHearingDate))
                result.CourtHearingDate = courtHearingDate.Date;
            else
                result.CourtHearingDate = null;

            if (TimeSpan.TryParse(data.CourtHearingTime, out TimeSpan courtHearingTime))
                result.CourtHearingTime = courtHearingTime;
            else
                result.CourtHearingTime = null;

            result.CourtTitle = data.CourtTitle;
            result.CaseNumber = data.CaseNumber;
            result.Notes = data.Notes;

            return result;
        }

        /// <summary>
        /// Uses the same null and parse rules. The three dates and the sum are parsed
        /// independently, so one bad value leaves the others intact.
        /// </summary>
        private DebtExecutiveDocumentInfo ParseDebtExecutiveDocumentInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdebt_executive_documentsNull() || string.IsNullOrEmpty(debt.debt_executive_documents))
            {
                return null;
            }

            var result = new DebtExecutiveDocumentInfo();

            var data = JsonConvert.DeserializeObject<DebtExecutiveDocumentsData>(debt.debt_executive_documents);

            result.IsExecutiveListReceived = data.IsExecutiveListReceived;
            result.DocSeries = data.DocSeries;
            result.DocNumber = data.DocNumber;

            if (DateTime.TryParse(data.DocDate, out DateTime docDate))
                result.DocDate = docDate.Date;
            else
                result.DocDate = null;

            double.TryParse(data.ExecutiveListSum, out double executiveListSum);
            result.ExecutiveListSum = executiveListSum;

            result.IsEnforcementProceedingsInitiated = data.IsEnforcementProceedingsInitiated;
            if (DateTime.TryParse(data.DateOfInitiationOfEnforcementProceedings, out DateTime dateOfInitiationOfEnforcementProceedings))
                result.DateOfInitiationOfEnforcementProceedings = dateOfInitiationOfEnforcementProceedings.Date;
            else
                result.DateOfInitiationOfEnforcementProceedings = null;

            result.NumberOfEnforcementProceedings = data.NumberOfEnforcementProceedings;
            result.NameOfTheBailiff = data.NameOfTheBailiff;

            result.IsEnforcementProceedingsCompleted = data.IsEnforcementProceedingsCompleted;
            if (DateTime.TryParse(data.DateOfCompletionOfTheEnforcementProceedings, out DateTime dateOfCompletionOfTheEnforcementProceedings))
                result.DateOfCompletionOfTheEnforcementProceedings = dateOfCompletionOfTheEnforcementProceedings.Date;
            else
                result.DateOfCompletionOfTheEnforcementProceedings = null;

            result.EndReason = data.EndReason;
            result.Notes = data.Notes;

            return result;
        }

        /// <summary>
        /// Only the registry-submission date is parsed; status and case number are copied as
        /// stored.
        /// </summary>
        private DebtDebitorBankruptcyInfo ParseDebtDebitorBankruptcyInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdebtor_bankruptcyNull() || string.IsNullOrEmpty(debt.debtor_bankruptcy))
            {
                return null;
            }

            var result = new DebtDebitorBankruptcyInfo();

            var data = JsonConvert.DeserializeObject<DebitorBankruptcyData>(debt.debtor_bankruptcy);

            result.BankruptStatus = data.BankruptStatus;
            result.CaseNumber = data.CaseNumber;
            result.IsIncludeInRegistrySend = data.IsIncludeInRegistrySend;
            if (DateTime.TryParse(data.IncludeInRegistrySendDate, out DateTime includeInRegistrySendDate))
                result.IncludeInRegistrySendDate = includeInRegistrySendDate.Date;
            else
                result.IncludeInRegistrySendDate = null;

            result.Notes = data.Notes;

            return result;
        }

        /// <summary>
        /// Unlike the other parsers, this returns an empty list rather than null when the column is
        /// absent.
        /// </summary>
        private List<DebtDeductInfo> ParseDebtDeductInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdeduct_jsonNull() || string.IsNullOrEmpty(debt.deduct_json))
            {
                return new List<DebtDeductInfo>();
            }

            var result = new List<DebtDeductInfo>();

            var data = JsonConvert.DeserializeObject<DebtDeductModel>(debt.deduct_json);

            foreach (var row in data.DeductList)
            {
                var item = new DebtDeductInfo();
                item.Amount = row.Amount;
                item.Notes = row.Notes;

                result.Add(item);
            }

            return result;
        }

        /// <summary>
        /// Its IsSold and SoldSum feed PaidSum in GetDebtorDebtForPreview. A completed sale whose
        /// sum does not parse adds 0.
        /// </summary>
        private DebtSaleInfo ParseDebtSaleInfo(DeptorsDebtDS.DeptorsDebtRow debt)
        {
            if (debt.Isdebt_saleNull() || string.IsNullOrEmpty(debt.debt_sale))
            {
                return null;
            }

            var result = new DebtSaleInfo();

            var data = JsonConvert.DeserializeObject<DebtSaleData>(debt.debt_sale);

            result.IsSold = data.IsSold;
            double.TryParse(data.SoldSum, out double soldSum);
            result.SoldSum = soldSum;
            if (DateTime.TryParse(data.SoldDate, out DateTime soldDate))
                result.SoldDate = soldDate.Date;
            else
                result.SoldDate = null;

            result.SoldDocNum = data.SoldDocNum;
            result.Notes = data.Notes;

            return result;
        }
        #endregion
    }
}
