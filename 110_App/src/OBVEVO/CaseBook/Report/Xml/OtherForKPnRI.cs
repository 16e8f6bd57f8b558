/*
 * Gathers the "other information" data of the completion report and its preview: outgoing
 * payments, receipts on the debtor's accounts, receivables owed to the debtor, employees and
 * subsidiary-liability claims. Each comes from its data adapter or from JSON stored on the
 * procedure. GetDebtorDebtForPreview turns each receivable row into a DebtorDebtInfo, expanding
 * the row's JSON columns through the private Get…Info helpers. It optionally appends an
 * individual's personal property items, then gives every item its share of the total through
 * SetPercentDebt and GetPercentSignsCount. The only state shared across calls is the logger and
 * two status constants.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.CaseBook.Xml;
using System.Data;
using log4net;
using OBVEVO.Data;
using Newtonsoft.Json;
using Excel = Microsoft.Office.Interop.Excel;
using OBVEVO.Data.DebtorDebt.DebtorDebt;
using OBVEVO.Domain.DebtorDebt;
using System.Web.Script.Serialization;
using OBVEVO.Data.Procedures;
using OBVEVO.Domain.Procedures;
using OBVEVO.Data.ProcessingPeriod;
using OBVEVO.Data.PersonalProperty;
using OBVEVO.Domain.PersonalProperty;
using GARTARO.Domain;
using GARTARO.Domain.DebtorDebt;
using GARTARO.Data.CS.DebitorDebt.Model;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Класс для формирования выгрузки в XML формат для типа обмена «Отчет о выполнении процедуры» (КП, РИ) 
    /// (прочая информация)
    /// </summary>

    public class OtherForKPnRI
    {
        /// <summary>
        /// Values of "accounts_receivable_status" in personal property JSON under which the item's
        /// sale value counts as paid. Any other status leaves the paid sum at 0.
        /// </summary>
        private const string DEBT_STATUS_PENALTY = "1";
        private const string DEBT_STATUS_SELL = "3";

        /// <summary>
        /// Used by GetPayments and GetWorkersInfo to log failures instead of passing them to the
        /// caller.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(OtherForKPnRI));

        /// <summary>
        /// Получение информации о выплатах у банкрота для раздела "Прочая информация" отчета КП/РИ
        /// </summary>
        /// <param name="manProdId">Идентификатор процедуры банкротства</param>
        /// <returns></returns>
        public List<Выплата> GetPayments(Guid manProdId)
        {

            // Filled in payment date order; on a failure, the payments already added are still
            // returned.
            List<Выплата> payment = new List<Выплата>();

            try
            {
                IntegrationPaymentsDT listPay = GARTARO.Data.Integration.IntegrationPaymentsTableAdapter.GetListOutPayments(manProdId);
                if (listPay.Rows.Count == 0)
                    return payment;

                foreach (IntegrationPaymentsListRow pay in listPay.OrderBy(t => t.PAYMENT_DATE))
                {
                    try
                    {
                        // Math.Abs stores each amount as positive; for example, -1500 becomes
                        // 1500.
                        Выплата paym = new Выплата()
                        {
                            Размер = Math.Abs(pay.AMOUNT),
                            Дата = pay.PAYMENT_DATE
                        };
                        payment.Add(paym);
                    }
                    catch (Exception ex)
                    {
                        // A failing row is logged and skipped, and the loop goes on with the next
                        // payment.
                        _log.ErrorFormat("Ошибка при получении выплаты: {0}", ex);
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure of the query or of the sorted enumeration ends processing; rows added
                // earlier stay in the result.
                _log.ErrorFormat("Ошибка при получении списка выплат: {0}", ex);
            }
            return payment;
        }
        /// <summary>
        /// Получение информации о поступлениях на счет банкрота
        /// </summary>
        /// <param name="manprocId"></param>
        /// <returns></returns>

        public List<Поступление> GetAccountTransactionsInfo(Guid manprocId)
        {
            List<Поступление> transactions1 = new List<Поступление>();
            // Reads every personal account of the procedure and lists all its transactions, one
            // query per account, without sorting.
            AccountingDepartmentIntegrationTableAdapter adIntTableAdapter = new AccountingDepartmentIntegrationTableAdapter();
            AccountingDepartmentIntegrationDataTable adIntDataTable = adIntTableAdapter.GetListPersonalAccountByManProcID(manprocId);
            foreach (var adIntRow in adIntDataTable)
            {
                AccountTransactionsIntegrationTableAdapter atAdapter = new AccountTransactionsIntegrationTableAdapter();
                AccountTransactionsIntegrationDataTable atDataTable = atAdapter.GetListByPersonalAccount(manprocId, adIntRow.PERSONAL_ACCOUNT, null, null);
                foreach (var atRow in atDataTable.AsEnumerable())
                {
                    // Each field becomes null when its column is null. The amount is formatted by
                    // Convert.ToString with the current culture.
                    Поступление transactions = new Поступление
                    {
                        Источник = !atRow.IsC_NAMENull() ? atRow.C_NAME : null,
                        Дата = !atRow.IsTRANSACTION_DATE_TIMENull() ? XMLModelDateHelper.GetDateString(atRow.TRANSACTION_DATE_TIME) : null,
                        Сумма = !atRow.IsAMOUNT_VALUENull() ? Convert.ToString(atRow.AMOUNT_VALUE) : null
                    };
                    transactions1.Add(transactions);
                }
            }
            return transactions1;
        }


        /// <summary>
        /// Preview variant that uses only the first account of the DebtorsFounds accounting group
        /// and sorts its transactions by date. With no such account, the list is empty.
        /// </summary>
        public List<Поступление> GetAccountTransactionsInfoForPreview(Guid manprocId)
        {
            List<Поступление> transactions1 = new List<Поступление>();

            AccountTransactionsIntegrationTableAdapter accountTransactionsAdapter = new AccountTransactionsIntegrationTableAdapter();
            AccountTransactionsIntegrationDataTable accountTransactionsDataTable = new AccountTransactionsIntegrationDataTable();


            AccountingDepartmentIntegrationDataTable adIntDataTable =
                AccountingDepartmentHelper.GetAccountDepartamentByManprocId(manprocId, AccountingGroupsEnum.DebtorsFounds);

            if (adIntDataTable.Rows.Count > 0)
            {
                // Any further accounts in the group are not read.
                accountTransactionsDataTable = accountTransactionsAdapter.GetListByManagerProceduresIntegration(manprocId, adIntDataTable[0].PERSONAL_ACCOUNT);

                foreach (var atRow in accountTransactionsDataTable.OrderBy(x => x.TRANSACTION_DATE_TIME))
                {
                    // The source stays an empty string when the holder name is null, even if a
                    // payment purpose exists.
                    string source = string.Empty;
                    if (!atRow.IsACCOUNT_HOLDER_NAMENull())
                    {
                        source = atRow.ACCOUNT_HOLDER_NAME.Trim();
                        if (!atRow.IsPURPOSE_OF_PAYMENTNull() && !string.IsNullOrEmpty(atRow.PURPOSE_OF_PAYMENT))
                        {
                            // The purpose is appended only when it differs from the trimmed holder
                            // name. Holder "A" with purpose "B" gives "A - B", while both "A"
                            // gives "A".
                            if (source != atRow.PURPOSE_OF_PAYMENT.Trim())
                                source = string.Format("{0} - {1}", source, atRow.PURPOSE_OF_PAYMENT.Trim());
                        }
                    }

                    Поступление transactions = new Поступление
                    {
                        Источник = source,
                        Дата = !atRow.IsTRANSACTION_DATE_TIMENull() ? XMLModelDateHelper.GetDateString(atRow.TRANSACTION_DATE_TIME) : null,
                        Сумма = !atRow.IsAMOUNT_VALUENull() ? Convert.ToString(atRow.AMOUNT_VALUE) : null
                    };
                    transactions1.Add(transactions);
                }
            }
            return transactions1;
        }
        /// <summary>
        /// Задолженность перед банкротом дебиторами
        /// </summary>
        /// <param name="manprocId"></param>
        /// <returns></returns>

        public List<Задолженность> GetDeptorsDebt(Guid manprocId)
        {
            // Produces one entry per receivable row. The share of the total is left null here, and
            // the sums are strings in the current culture, or null when missing.
            List<Задолженность> zadolj = new List<Задолженность>();

            DebitorDebtForCasebookDataTable dt = DebtsHelper.GetDebtRepository(manprocId).GetAll();
            foreach (DebitorDebtForCasebookRow row in dt)
            {
                Задолженность zadoljTemp = new Задолженность
                {
                    Дебитор = new Дебитор
                    {
                        Наименование = !row.IsDEBTOR_NAMENull() ? row.DEBTOR_NAME : null,
                        ИНН = !row.IsDEBTOR_INNNull() ? row.DEBTOR_INN : null
                    },
                    Предьявлена = new Предьявлена
                    {
                        Сумма = !row.IsDEBT_SUMNull() ? Convert.ToString(row.DEBT_SUM) : null,
                        Доля_в_общей_задолженности = null,
                        Получено_от_взыскания = !row.IsEXACT_SUMNull() ? Convert.ToString(row.EXACT_SUM) : null
                    }
                };
                zadolj.Add(zadoljTemp);
            }
            return zadolj;
        }
        /// <summary>
        /// Список работников банкрота
        /// </summary>
        /// <param name="deptorId"></param>
        /// <returns></returns>

        public Работники GetWorkersInfo(Guid deptorId)
        {
            // Employees are split by STATUS: "1" goes to the dismissed list and any other value to
            // the working list.
            List<Работник> rabotaet = new List<Работник>();
            List<Работник> uvolen = new List<Работник>();
            try
            {
                EmployeeDataTable dataTable = GARTARO.Data.DebtorDebt.DebtorDebt.EmployeeTableAdapter.GetEmployeeList(deptorId);

                foreach (var row in dataTable)
                {
                    string lastName = row.LAST_NAME;
                    string firstName = row.FIRST_NAME;
                    // The leading space is added only together with a middle name, so a name
                    // without one has no trailing space.
                    string middleName = !row.IsMIDDLE_NAMENull() ? " " + row.MIDDLE_NAME : null;

                    Работник work1 = new Работник
                    {
                        ФИО = lastName + " " + firstName + middleName,
                        Должность = row.EMPOLOYEE_POSITION,
                        Дата_приказа_об_увольнении = !row.IsSTOP_DATENull() ? XMLModelDateHelper.GetDateString(row.STOP_DATE) : null,
                    };
                    if (row.STATUS == "1")
                    {
                        uvolen.Add(work1);
                    }
                    else
                    {
                        rabotaet.Add(work1);
                    }

                }
                // Only the first notification row's date is used; no row, or a null date, gives
                // null.
                DebtorNotificationsDataTable dataNotif = GARTARO.Data.Procedures.DebtorNotificationsTableAdapter.GetPreviewList(deptorId);
                return new Работники
                {
                    Дата_уведомления = dataNotif.Rows.Count > 0 ? !dataNotif[0].IsDN_DATENull() ? XMLModelDateHelper.GetDateString(dataNotif[0].DN_DATE) : null : null,
                    Работающие = rabotaet.ToArray(),
                    Уволенные = uvolen.ToArray()
                };
            }
            catch (Exception ex)
            {
                // On any error, both lists are returned as null rather than empty, so callers must
                // allow for null arrays.
                _log.Error("Ошибка при получении списка работников.", ex);
                Console.WriteLine("Ошибка при получении списка работников. Возможно отсутствуют соответствующие значения");
                return new Работники
                {
                    Дата_уведомления = null,
                    Работающие = null,
                    Уволенные = null
                };
            }
        }

        /// <summary>
        /// Список работников банкрота. для предварительного просмотра.
        /// </summary>
        /// <param name="deptorId"></param>
        /// <param name="manprocId"></param>
        /// <returns></returns>
        public Работники GetWorkersInfoForPreview(Guid deptorId, Guid manprocId)
        {
            // Preview variant that sorts employees by the procedure's dates rather than by STATUS.
            List<Работник> rabotaet = new List<Работник>();
            List<Работник> uvolen = new List<Работник>();

            // Expects at least one procedure row; indexing [0] throws when none is found.
            VProcedureInfo procedureInfo = GARTARO.Data.DebtorDebt.ddInfo.VProcedureInfoTableAdapter.GetProcedureInfo(manprocId)[0];
            System.DateTime dateBegin;
            // The window starts at case acceptance, or at request acceptance when that is empty.
            // It ends at the procedure introduction date, or at LEGECY_ADMISION_DATE when that is
            // empty.
            if (procedureInfo.IsCaseAcceptDateNull())
            {
                dateBegin = procedureInfo.RequestAcceptDate;
            }
            else
            {
                dateBegin = procedureInfo.CaseAcceptDate;
            }
            System.DateTime dateEnd;
            if (procedureInfo.IsINTRODUCTION_PROC_DATENull())
            {
                dateEnd = procedureInfo.LEGECY_ADMISION_DATE;
            }
            else
            {
                dateEnd = procedureInfo.INTRODUCTION_PROC_DATE;
            }
            EmployeeDataTable dataTable = GARTARO.Data.DebtorDebt.DebtorDebt.EmployeeTableAdapter.GetEmployeeList(deptorId);
            List<EmployeeRow> workers = dataTable.ToList();
            foreach (EmployeeRow emp in workers)
            {
                // Null name parts become empty strings; Trim removes spaces only at the ends of
                // the joined name.
                string fio = string.Format("{0} {1} {2}", emp.IsLAST_NAMENull() ? "" : emp.LAST_NAME, emp.IsFIRST_NAMENull() ? "" : emp.FIRST_NAME, emp.IsMIDDLE_NAMENull() ? "" : emp.MIDDLE_NAME).Trim();
                // The date uses the "D" long date pattern of the current culture, unlike the
                // XMLModelDateHelper format used in GetWorkersInfo.
                Работник work1 = new Работник
                {
                    ФИО = fio,
                    Должность = emp.EMPOLOYEE_POSITION,
                    Дата_приказа_об_увольнении = emp.IsSTOP_DATENull() ? null : emp.STOP_DATE.ToString("D")
                };
                // A stop date inside the window, with both ends inclusive, marks the employee as
                // dismissed.
                if (!emp.IsSTOP_DATENull() && emp.STOP_DATE >= dateBegin && emp.STOP_DATE <= dateEnd)
                {
                    uvolen.Add(work1);
                    continue;
                }
                // Reached only when the stop date is null or outside the window. Employees with a
                // null stop date, or one after the window's end, count as working and have the
                // date cleared. Those who left before the window began are left out entirely.
                if (emp.IsSTOP_DATENull() || !(!emp.IsSTOP_DATENull() && emp.STOP_DATE < dateBegin))
                {
                    work1.Дата_приказа_об_увольнении = null;
                    rabotaet.Add(work1);
                }
            }
            DebtorNotificationsDataTable dataNotif = GARTARO.Data.Procedures.DebtorNotificationsTableAdapter.GetPreviewList(deptorId);
            // Without a notification row or date, the text is a line of underscores instead of
            // null.
            string dateNotificate = dataNotif.Rows.Count > 0 ? !dataNotif[0].IsDN_DATENull() ? dataNotif[0].DN_DATE.ToString("D") : "________________." : "________________.";
            return new Работники
            {
                Дата_уведомления = dateNotificate,
                Работающие = rabotaet.ToArray(),
                Уволенные = uvolen.ToArray()
            };
        }

        /// <summary>
        /// Получение информации "Предъявлены требования к третьим лицам, в деле о банкротстве которых должник является подконтрольным и внешнему управляющему предлагается привлечь к субсидиарной ответственности" 
        /// раздела "Прочая информация" отчета КП/РИ
        /// </summary>
        /// <param name="procedureInfo"></param>
        /// <returns></returns>
        public List<Субсидиарка> GetSubsidiaryInfo(VProcedureInfo procedureInfo)
        {
            // Maps the SUBSIDIARY_PERSONS JSON one entry to one result; a null or empty list gives
            // an empty result.
            List<Субсидиарка> result = new List<Субсидиарка>();

            JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
            List<SubsidiaryJson> subsJ = jsSerializer.Deserialize<List<SubsidiaryJson>>(procedureInfo.SUBSIDIARY_PERSONS);

            if (subsJ != null && subsJ.Count > 0)
            {
                foreach (SubsidiaryJson item in subsJ)
                {
                    Субсидиарка subs = new Субсидиарка()
                    {
                        Лицо = item.ПривлечённыеЛица,
                        Дата_требований = item.ДатаТребований,
                        Сумма_требований = item.СуммаТребований,
                        Результат = item.Результат
                    };
                    result.Add(subs);
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the preview list of receivables with one item per debt row and its JSON details
        /// expanded. When isPhysical is true, it adds personal property documents marked
        /// object_not_sale. Afterwards every item gets its share of the summed DebtSum.
        /// </summary>
        public List<DebtorDebtInfo> GetDebtorDebtForPreview(Guid manprocId, bool isPhysical)
        {
            List<DebtorDebtInfo> debtorDebts = new List<DebtorDebtInfo>();
            DebitorDebtForCasebookDataTable debtorDebtDataTable = DebtsHelper.GetDebtRepository(manprocId).GetAllWithStatus();
            foreach (DebitorDebtForCasebookRow debtRow in debtorDebtDataTable)
            {
                DebtorDebtInfo debtorDebtInfo = new DebtorDebtInfo();

                debtorDebtInfo.IsPersonalItem = false;
                debtorDebtInfo.DebtorName = debtRow.IsDEBTOR_NAMENull() ? string.Empty : debtRow.DEBTOR_NAME;
                debtorDebtInfo.DebtorINN = debtRow.IsDEBTOR_INNNull() ? string.Empty : debtRow.DEBTOR_INN;
                debtorDebtInfo.DebtSum = debtRow.IsDEBT_SUMNull() ? 0 : debtRow.DEBT_SUM;
                debtorDebtInfo.RepaidSum = debtRow.IsREPAID_SUMNull() ? 0 : debtRow.REPAID_SUM;
                debtorDebtInfo.ExactSum = debtRow.IsEXACT_SUMNull() ? 0 : debtRow.EXACT_SUM;
                debtorDebtInfo.DebtSaleInfo = GetDebtSaleInfo(debtRow);
                // The sold sum counts only when sale info exists and IsSold is true; a null
                // DebtSaleInfo gives 0.
                double soldSum = debtorDebtInfo.DebtSaleInfo?.IsSold == true ? debtorDebtInfo.DebtSaleInfo.SoldSum : 0;
                // For example, repaid 100, exact 50 and a sold debt with SoldSum 30 give PaidSum
                // 180; if unsold, the result is 150.
                debtorDebtInfo.PaidSum = debtorDebtInfo.RepaidSum + debtorDebtInfo.ExactSum + soldSum;
                debtorDebtInfo.DebtPretenzionInfo = GetPretenzionInfo(debtRow);
                debtorDebtInfo.DebtCourtInfo = GetDebtCourtInfo(debtRow);
                debtorDebtInfo.DebtExecutiveDocumentInfo = GetExecutiveDocumentsInfo(debtRow);
                debtorDebtInfo.DebtDebitorBankruptcyInfo = GetDebitorBankruptcyInfo(debtRow);
                debtorDebtInfo.DebtDeductList = GetDebtDedcutInfo(debtRow);
                debtorDebtInfo.Notes = debtRow.IsNOTENull() ? string.Empty : debtRow.NOTE;

                debtorDebts.Add(debtorDebtInfo);
            }

            if (isPhysical)
            {
                PersonalPropertyDataTable table = PersonalPropertyTableAdapter.GetPersonalProperty(manprocId, PersonalPropertyTypeMessage.Document);
                foreach (OBVEVO.Domain.PersonalProperty.PersonalPropertyItem row in table)
                {
                    // Each property item's JSON becomes a key-value map, and each field below is
                    // read only when its key is present.
                    Dictionary<string, dynamic> deserializePP = JsonConvert.DeserializeObject<Dictionary<string, dynamic>>(row.ItemInfo);

                    if (deserializePP.ContainsKey("object_not_sale") && Convert.ToBoolean(deserializePP["object_not_sale"]))
                    {
                        string debtorName = string.Empty;
                        double debtSum = 0;
                        double paidSum = 0;
                        string notes = string.Empty;

                        if (deserializePP.ContainsKey("name") && !string.IsNullOrEmpty(deserializePP["name"].ToString()))
                        {
                            debtorName = deserializePP["name"].ToString();
                        }
                        if (deserializePP.ContainsKey("cost") && !string.IsNullOrEmpty(deserializePP["cost"].ToString()))
                        {
                            // An unparseable cost leaves debtSum at 0, so the item adds nothing to
                            // the total.
                            double.TryParse(deserializePP["cost"].ToString(), out debtSum);
                        }
                        if (deserializePP.ContainsKey("accounts_receivable_status"))
                        {
                            // The paid sum is read only for the penalty or sale status; other
                            // statuses report 0 paid.
                            if (deserializePP["accounts_receivable_status"].Equals(DEBT_STATUS_PENALTY) ||
                                deserializePP["accounts_receivable_status"].Equals(DEBT_STATUS_SELL))
                            {
                                if (deserializePP.ContainsKey("object_sale_value") && !string.IsNullOrEmpty(deserializePP["object_sale_value"].ToString()))
                                {
                                    double.TryParse(deserializePP["object_sale_value"].ToString(), out paidSum);
                                }
                            }
                        }
                        // Notes come from description only when show_description is true.
                        if (deserializePP.ContainsKey("show_description") && Convert.ToBoolean(deserializePP["show_description"]))
                        {
                            if (deserializePP.ContainsKey("description") && !string.IsNullOrEmpty(deserializePP["description"].ToString()))
                            {
                                notes = deserializePP["description"].ToString();
                            }
                        }
                        // Property items carry no repaid, exact, sale, claim, court or enforcement
                        // details; those members keep their defaults.
                        debtorDebts.Add(new DebtorDebtInfo() { IsPersonalItem = true, DebtorName = debtorName, DebtSum = debtSum, PaidSum = paidSum, Notes = notes });
                    }
                }
            }

            // Shares are computed after all items are added, so property items count toward the
            // total.
            SetPercentDebt(debtorDebts, debtorDebts.Sum(x => x.DebtSum));

            return debtorDebts;
        }

        /// <summary>
        /// Works in two passes. The first finds the largest number of decimals any share needs to
        /// avoid rounding to zero, at least 3. The second rounds every share to that same
        /// precision.
        /// </summary>
        private void SetPercentDebt(List<DebtorDebtInfo> debtorDebts, double totalSum)
        {
            int debtSignsCount = 3;
            foreach (DebtorDebtInfo debtor in debtorDebts)
            {
                // A zero total makes each share NaN or infinity, and GetPercentSignsCount returns
                // 3 for either.
                double debtPercentExact = ((Convert.ToDouble(debtor.DebtSum) / totalSum) * 100);
                int signsCount = GetPercentSignsCount(debtPercentExact);
                if (signsCount > debtSignsCount)
                    debtSignsCount = signsCount;
            }

            foreach (DebtorDebtInfo debtor in debtorDebts)
            {
                double debtPercentExact = ((Convert.ToDouble(debtor.DebtSum) / totalSum) * 100);
                // The format drops trailing zeros. For example, with debts 999999 and 1, the
                // shares 99.9999 and 0.0001 need 4 decimals and print as "99.9999%" and "0.0001%".
                debtor.Percent = string.Format("{0:0.#########}%", Math.Round(debtPercentExact, debtSignsCount));
            }
        }

        /// <summary>
        /// Returns the smallest number of decimals from 3 up to 9 at which the value does not round
        /// to 0. Zero, or a value still 0 at 9 decimals, gives 3. For example, 0.00042 rounds to 0
        /// at 3 decimals and to 0.0004 at 4, so the result is 4.
        /// </summary>
        private int GetPercentSignsCount(double percentValue)
        {
            if (percentValue == 0)
                return 3;

            int result = 3;
            while (Math.Round(percentValue, result) == 0)
            {
                if (result == 9)
                    return 3;
                result++;
            }
            return result;
        }

        /// <summary>
        /// Returns null when the column is null or empty; otherwise it parses the claim JSON. Dates
        /// that parse keep only their date part and others become null, and an unparseable approved
        /// sum becomes 0.
        /// </summary>
        private DebtPretenzionInfo GetPretenzionInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsPRETENTION_INFONull() || string.IsNullOrEmpty(debtRow.PRETENTION_INFO))
                return null;

            DebtPretenzionInfo debtPretenzionInfo = new DebtPretenzionInfo();
            DebtPretenzionInfoData deserializePretenzion = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(debtRow.PRETENTION_INFO);

            debtPretenzionInfo.IsSend = deserializePretenzion.IsSend;
            debtPretenzionInfo.IsAnswerReceived = deserializePretenzion.IsAnswerReceived;
            DateTime tempDate;
            // DateTime.TryParse uses the current culture, so stored date text in another format
            // ends up as null.
            if (DateTime.TryParse(deserializePretenzion.SendDate, out tempDate))
                debtPretenzionInfo.SendDate = tempDate.Date;
            else
                debtPretenzionInfo.SendDate = null;

            if (DateTime.TryParse(deserializePretenzion.AnswerReceivedDate, out tempDate))
                debtPretenzionInfo.AnswerReceivedDate = tempDate.Date;
            else
                debtPretenzionInfo.AnswerReceivedDate = null;

            double tempSum;
            double.TryParse(deserializePretenzion.ApprovedSumm, out tempSum);
            debtPretenzionInfo.ApprovedSumm = tempSum;

            debtPretenzionInfo.Notes = deserializePretenzion.Notes;

            return debtPretenzionInfo;
        }

        /// <summary>
        /// Follows the same pattern for court data. The hearing time is parsed with
        /// TimeSpan.TryParse and becomes null when invalid.
        /// </summary>
        private DebtCourtInfo GetDebtCourtInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsCOURT_INFONull() || string.IsNullOrEmpty(debtRow.COURT_INFO))
                return null;

            DebtCourtInfo debtCourtInfo = new DebtCourtInfo();
            DebtCourtData deserializeCourt = JsonConvert.DeserializeObject<DebtCourtData>(debtRow.COURT_INFO);

            debtCourtInfo.IsSend = deserializeCourt.IsSend;
            debtCourtInfo.IsCourtHearingScheduled = deserializeCourt.IsCourtHearingScheduled;
            DateTime tempDate;
            if (DateTime.TryParse(deserializeCourt.SendDate, out tempDate))
                debtCourtInfo.SendDate = tempDate.Date;
            else
                debtCourtInfo.SendDate = null;

            if (DateTime.TryParse(deserializeCourt.CourtHearingDate, out tempDate))
                debtCourtInfo.CourtHearingDate = tempDate.Date;
            else
                debtCourtInfo.CourtHearingDate = null;

            TimeSpan tempTime;
            if (TimeSpan.TryParse(deserializeCourt.CourtHearingTime, out tempTime))
                debtCourtInfo.CourtHearingTime = tempTime;
            else
                debtCourtInfo.CourtHearingTime = null;

            debtCourtInfo.CourtTitle = deserializeCourt.CourtTitle;
            debtCourtInfo.CaseNumber = deserializeCourt.CaseNumber;
            debtCourtInfo.Notes = deserializeCourt.Notes;

            return debtCourtInfo;
        }

        /// <summary>
        /// Follows the same pattern for writs and enforcement proceedings: each date is parsed or
        /// set to null, the writ sum is parsed or set to 0, and text is copied as stored.
        /// </summary>
        private DebtExecutiveDocumentInfo GetExecutiveDocumentsInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsEXECUTIVE_DOCSNull() || string.IsNullOrEmpty(debtRow.EXECUTIVE_DOCS))
                return null;

            DebtExecutiveDocumentInfo debtExecutiveDocumentInfo = new DebtExecutiveDocumentInfo();
            DebtExecutiveDocumentsData deserializeExecDocs = JsonConvert.DeserializeObject<DebtExecutiveDocumentsData>(debtRow.EXECUTIVE_DOCS);

            debtExecutiveDocumentInfo.IsExecutiveListReceived = deserializeExecDocs.IsExecutiveListReceived;
            debtExecutiveDocumentInfo.DocSeries = deserializeExecDocs.DocSeries;
            debtExecutiveDocumentInfo.DocNumber = deserializeExecDocs.DocNumber;
            DateTime tempDate;
            if (DateTime.TryParse(deserializeExecDocs.DocDate, out tempDate))
                debtExecutiveDocumentInfo.DocDate = tempDate.Date;
            else
                debtExecutiveDocumentInfo.DocDate = null;

            double tempSum;
            double.TryParse(deserializeExecDocs.ExecutiveListSum, out tempSum);
            debtExecutiveDocumentInfo.ExecutiveListSum = tempSum;

            debtExecutiveDocumentInfo.IsEnforcementProceedingsInitiated = deserializeExecDocs.IsEnforcementProceedingsInitiated;
            if (DateTime.TryParse(deserializeExecDocs.DateOfInitiationOfEnforcementProceedings, out tempDate))
                debtExecutiveDocumentInfo.DateOfInitiationOfEnforcementProceedings = tempDate.Date;
            else
                debtExecutiveDocumentInfo.DateOfInitiationOfEnforcementProceedings = null;

            debtExecutiveDocumentInfo.NumberOfEnforcementProceedings = deserializeExecDocs.NumberOfEnforcementProceedings;
            debtExecutiveDocumentInfo.NameOfTheBailiff = deserializeExecDocs.NameOfTheBailiff;

            debtExecutiveDocumentInfo.IsEnforcementProceedingsCompleted = deserializeExecDocs.IsEnforcementProceedingsCompleted;
            if (DateTime.TryParse(deserializeExecDocs.DateOfCompletionOfTheEnforcementProceedings, out tempDate))
                debtExecutiveDocumentInfo.DateOfCompletionOfTheEnforcementProceedings = tempDate.Date;
            else
                debtExecutiveDocumentInfo.DateOfCompletionOfTheEnforcementProceedings = null;

            debtExecutiveDocumentInfo.EndReason = deserializeExecDocs.EndReason;
            debtExecutiveDocumentInfo.Notes = deserializeExecDocs.Notes;

            return debtExecutiveDocumentInfo;
        }

        /// <summary>
        /// Follows the same pattern for the receivable debtor's own bankruptcy; only the registry
        /// submission date is parsed.
        /// </summary>
        private DebtDebitorBankruptcyInfo GetDebitorBankruptcyInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsDEBITOR_BANKRUPTCYNull() || string.IsNullOrEmpty(debtRow.DEBITOR_BANKRUPTCY))
                return null;

            DebtDebitorBankruptcyInfo debtDebitorBankruptcyInfo = new DebtDebitorBankruptcyInfo();
            DebitorBankruptcyData deserializeBankruptcy = JsonConvert.DeserializeObject<DebitorBankruptcyData>(debtRow.DEBITOR_BANKRUPTCY);

            debtDebitorBankruptcyInfo.BankruptStatus = deserializeBankruptcy.BankruptStatus;
            debtDebitorBankruptcyInfo.CaseNumber = deserializeBankruptcy.CaseNumber;
            debtDebitorBankruptcyInfo.IsIncludeInRegistrySend = deserializeBankruptcy.IsIncludeInRegistrySend;
            DateTime tempDate;
            if (DateTime.TryParse(deserializeBankruptcy.IncludeInRegistrySendDate, out tempDate))
                debtDebitorBankruptcyInfo.IncludeInRegistrySendDate = tempDate.Date;
            else
                debtDebitorBankruptcyInfo.IncludeInRegistrySendDate = null;
            debtDebitorBankruptcyInfo.Notes = deserializeBankruptcy.Notes;

            return debtDebitorBankruptcyInfo;
        }

        /// <summary>
        /// Unlike the other helpers, a null or empty column yields an empty list rather than null,
        /// so DebtDeductList is never null for debt rows.
        /// </summary>
        private List<DebtDeductInfo> GetDebtDedcutInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsDEDUCT_LISTNull() || string.IsNullOrEmpty(debtRow.DEDUCT_LIST))
                return new List<DebtDeductInfo>();

            List<DebtDeductInfo> debtDeductInfoList = new List<DebtDeductInfo>();
            var debtDeductModel = JsonConvert.DeserializeObject<DebtDeductModel>(debtRow.DEDUCT_LIST);
            // Creates one DebtDeductInfo per DeductList record, copying its amount and notes.
            foreach (var record in debtDeductModel.DeductList)
            {
                DebtDeductInfo debtDeductInfo = new DebtDeductInfo();
                debtDeductInfo.Amount = record.Amount;
                debtDeductInfo.Notes = record.Notes;
                debtDeductInfoList.Add(debtDeductInfo);
            }

            return debtDeductInfoList;
        }

        /// <summary>
        /// Returns null when there is no sale data; IsSold then decides in GetDebtorDebtForPreview
        /// whether SoldSum counts as paid. An unparseable sum becomes 0 and an unparseable date
        /// becomes null.
        /// </summary>
        private DebtSaleInfo GetDebtSaleInfo(DebitorDebtForCasebookRow debtRow)
        {
            if (debtRow.IsSALE_INFONull() || string.IsNullOrEmpty(debtRow.SALE_INFO))
                return null;

            DebtSaleInfo debtSaleInfo = new DebtSaleInfo();
            DebtSaleData deserializeCourt = JsonConvert.DeserializeObject<DebtSaleData>(debtRow.SALE_INFO);

            debtSaleInfo.IsSold = deserializeCourt.IsSold;
            double tempSum;
            double.TryParse(deserializeCourt.SoldSum, out tempSum);
            debtSaleInfo.SoldSum = tempSum;

            DateTime tempDate;
            if (DateTime.TryParse(deserializeCourt.SoldDate, out tempDate))
                debtSaleInfo.SoldDate = tempDate.Date;
            else
                debtSaleInfo.SoldDate = null;

            debtSaleInfo.SoldDocNum = deserializeCourt.SoldDocNum;
            debtSaleInfo.Notes = deserializeCourt.Notes;

            return debtSaleInfo;
        }
    }
}
