/*
 * Builds the report section on specialists engaged in a procedure. It produces one entry per team
 * row, covering name, contract, terms, payment and additional agreements. It also keeps running
 * totals of remuneration split into one-time, monthly, quarterly and hourly sums. Both Collect
 * overloads run the same loop: one over team rows loaded by procedure id, the other over the
 * buffer's team dataset. For each row, the main contract amount and every parseable amount from
 * its additional-agreement JSON are added to the totals. CollectAddDocData and CollectAddDocReason
 * then turn the same parsed agreements into labelled entries for that row's contract.
 */
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;
using static OBVEVO.Data.InternalDS;
using System.Linq;
using Newtonsoft.Json;
using System.Collections.Generic;
using System;
using OBVEVO.Domain.Procedures;
using OBVEVO.Data;
using GARTARO.ReportPreviewPersonal.Models;
using static OBVEVO.Data.ManagerProcedureTeamDS;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public class ManagerTeamData
    {
        /// <summary>
        /// Collects the section from the database for the given procedure. When dateReport is
        /// given, contracts dated after it are left out of both the list and the totals.
        /// </summary>
        public static Информация_о_привлеченных_специалистах Collect(Guid manProcId, DateTime? dateReport = null)
        {
            // Специалисты starts as an empty array, so the early return below yields an empty list
            // rather than null. The total fields stay unset.
            var teamInfo = new Информация_о_привлеченных_специалистах()
            {
                Специалисты = new Специалист[0]
            };

            var listSpec = new List<Специалист>();

            var currTemMember = ManagerProcedureTeamBO.GetAll(manProcId);

            // With no team rows, the empty section is returned and no totals are formatted.
            if (!currTemMember.ManagerProcedureTeam.Any())
            {
                return teamInfo;
            }

            // These totals accumulate across every kept row of the procedure, not per specialist.
            decimal amountTotalOne = 0;
            decimal amountTotalMonth = 0;
            decimal amountTotalQuarter = 0;
            decimal amountTotalHour = 0;

            foreach (var row in currTemMember.ManagerProcedureTeam)
            {
                // Rows without a contract date are always kept. A skipped row adds no entry and
                // contributes nothing to any total, including its agreements.
                if (!row.Isdoc_dateNull() && dateReport != null)
                {
                    var docDate = row.doc_date;
                    if (docDate > dateReport)
                        continue;
                }

                // 14.03.2022 Нельзя фильтровать по дате, т.к. вознаграждение может начаться до периода отчета:
                // - договор закл 21.02.2022 с датой начала 15.01.2022;
                // - дата начала периода отчета 01.03.2022.

                var fio = string.Empty;
                // For a person, the name is last, first and middle name joined by single spaces.
                // For an organization, only the lastname column is used and the other name parts
                // are ignored.
                if (!row.is_organization)
                {
                    string firstName = !row.IsfirstnameNull() ? row.firstname : string.Empty;
                    string middleName = !row.IsmiddlenameNull() ? row.middlename : string.Empty;
                    fio = (!row.IslastnameNull() ? row.lastname : string.Empty) + " " + firstName + " " + middleName;
                }
                else
                {
                    fio = !row.IslastnameNull() ? row.lastname : string.Empty;
                }
                IEnumerable<AdditionalContractInfo> addList = null;
                // A null or empty column leaves addList null. Otherwise the text must be a JSON
                // array readable as AdditionalContractInfo, and Newtonsoft throws on malformed
                // JSON.
                if (!row.Isadditional_contractNull() && !string.IsNullOrEmpty(row.additional_contract))
                {
                    //строку из БД преобразуем в список класса AdditionalContractInfo
                    addList = JsonConvert.DeserializeObject<IEnumerable<AdditionalContractInfo>>(row.additional_contract);
                }

                // A missing payment type is written into the row itself as FixedSum. The row's
                // dataset holds that value after this call, and the row is totalled as fixed-sum.
                if (row.Ispayment_typeNull())
                {
                    row.payment_type = (int)DBCommon.PaymentType.FixedSum;
                }

                // Payment types other than HourlyPay and FixedSum add nothing to any total, but
                // the row still gets an entry. A null amount adds 0.
                if (row.payment_type == (long)DBCommon.PaymentType.HourlyPay)
                {
                    amountTotalHour += !row.IsamountNull() ? row.amount : 0;
                }
                else if (row.payment_type == (long)DBCommon.PaymentType.FixedSum)
                {
                    // Fixed sums are bucketed by regularity: Quarterly and Monthly have their own
                    // totals, and a null or any other regularity counts as one-time. Example:
                    // fixed-sum rows of 5000 monthly and 3000 with no regularity give a monthly
                    // total of 5000 and a one-time total of 3000.
                    if (!row.IsregularityNull() && row.regularity == (long)DBCommon.ContractRegularity.Quarterly)
                    {
                        amountTotalQuarter += !row.IsamountNull() ? row.amount : 0;
                    }
                    else if (!row.IsregularityNull() && row.regularity == (long)DBCommon.ContractRegularity.Monthly)
                    {
                        amountTotalMonth += !row.IsamountNull() ? row.amount : 0;
                    }
                    else
                    {
                        amountTotalOne += !row.IsamountNull() ? row.amount : 0;
                    }
                }

                // Agreement amounts are added on top of the main contract amount, not in place of
                // it. Example: a monthly row of 10000 with one monthly fixed-sum agreement of
                // 12000 adds 22000 to the monthly total.
                if (addList != null)
                {
                    foreach (var item in addList)
                    {
                        var type = item.PaymentType;

                        decimal amount;
                        // The amount is a string in the JSON and is parsed with the current
                        // culture. An amount that fails to parse is skipped silently.
                        if (Decimal.TryParse(item.Amount, out amount))
                        {
                            // Agreements are matched by display name, comparing their PaymentType
                            // and Regularity strings with the names DBCommon returns for each enum
                            // value. A type name matching neither payment type adds nothing.
                            if (type == DBCommon.PaymentTypeName(DBCommon.PaymentType.HourlyPay))
                            {
                                amountTotalHour += amount;
                            }
                            else if (type == DBCommon.PaymentTypeName(DBCommon.PaymentType.FixedSum))
                            {
                                // As with the main row, a fixed-sum agreement with a missing or
                                // unmatched regularity name goes to the one-time total.
                                if (item.Regularity == DBCommon.ContractRegularityName(DBCommon.ContractRegularity.Quarterly))
                                {
                                    amountTotalQuarter += amount;
                                }
                                else if (item.Regularity == DBCommon.ContractRegularityName(DBCommon.ContractRegularity.Monthly))
                                {
                                    amountTotalMonth += amount;
                                }
                                else
                                {
                                    amountTotalOne += amount;
                                }
                            }
                        }
                    }
                }

                // Missing columns become empty strings here rather than null. ИНН is filled only
                // for organizations. Наименование is trimmed only at its ends, so a missing first
                // or middle name can leave a double space inside. Вид_начисления holds the
                // regularity as its numeric code in text. Доп_соглашения is built whenever the
                // column is non-null; an empty string there gives an empty array, because addList
                // stays null.
                listSpec.Add(new Специалист()
                {
                    Тип = row.is_organization ? "Организация" : "Специалист",
                    Аккредитация = !row.IsaccreditationNull() ? row.accreditation : string.Empty,
                    Наименование = fio.Trim(),
                    ИНН = row.is_organization ? (!row.IsinnNull() ? row.inn : string.Empty) : string.Empty,
                    Договор = new ДоговорСпециалиста()
                    {
                        Наименование = !row.Isdoc_kindNull() ? row.doc_kind : string.Empty,
                        Номер = !row.Isdoc_numberNull() ? row.doc_number : string.Empty,
                        Дата = !row.Isdoc_dateNull() ? XMLModelDateHelper.GetDateString(row.doc_date) : string.Empty,
                        Срок = new СрокиПоДоговру()
                        {
                            Начало = !row.Isstarting_dateNull() ? XMLModelDateHelper.GetDateString(row.starting_date) : string.Empty,
                            Конец = new ЗавершениеДоговора()
                            {
                                Дата = !row.Isexpiration_dateNull() ? XMLModelDateHelper.GetDateString(row.expiration_date) : string.Empty,
                                Событие = !row.Isexpiration_descNull() ? row.expiration_desc : string.Empty
                            }
                        },
                        Сведения_о_договоре = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(row),
                        Доп_соглашения = row.Isadditional_contractNull() ? new ДопСоглашение[0] : CollectAddDocData(addList, row),
                        Расторжение_договора = ManagerProcedureTeamBO.GetInfoOnTerminationOfContract(row)
                    },
                    Оплата = new ПлатежнаяИнформация()
                    {
                        Размер = !row.IsamountNull() ? Convert.ToString(row.amount) : string.Empty,
                        Вид_начисления = !row.IsregularityNull() ? Convert.ToString(row.regularity) : string.Empty,
                        Источник = !row.Isfounding_sourceNull() ? row.founding_source : string.Empty,
                        Сведения_об_оплате = ManagerProcedureTeamBO.SafeGetContractAmount(row).Trim()
                    },
                    Вид_расходов = ManagerProcedureTeamBO.SafeGetPaymentSource(row),
                    Характер_услуг = !row.IsdescriptionNull() ? row.description : string.Empty,
                    Дата_судебного_акта = !row.Iscourt_dateNull() ? XMLModelDateHelper.GetDateString(row.court_date) : string.Empty,
                    Признак_физического_лица = !row.is_organization
                });
            }

            // A total is formatted only when it is nonzero, so a payment kind with no amounts
            // leaves its field unset. The "#,#.00" pattern adds group separators and two decimals
            // in the current culture; for example, 1234.5 gives "1,234.50" where comma groups and
            // dot marks decimals.
            teamInfo.Специалисты = listSpec.ToArray();
            if (amountTotalOne != 0)
            {
                teamInfo.Размер_итого_единовременно = string.Format("Единовременно: {0:#,#.00} руб.", amountTotalOne);
            }
            if (amountTotalMonth != 0)
            {
                teamInfo.Размер_итого_месяц = string.Format("Ежемесячно: {0:#,#.00} руб.", amountTotalMonth);
            }
            if (amountTotalQuarter != 0)
            {
                teamInfo.Размер_итого_квартал = string.Format("Ежеквартально: {0:#,#.00} руб.", amountTotalQuarter);
            }
            if (amountTotalHour != 0)
            {
                teamInfo.Размер_итого_час = string.Format("Почасовая оплата: {0:#,#.00} руб.", amountTotalHour);
            }

            return teamInfo;
        }

        /// <summary>
        /// Behaves the same as the id-based overload, but reads team rows from the buffer's dataset
        /// instead of the database.
        /// </summary>
        public static Информация_о_привлеченных_специалистах Collect(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var teamInfo = new Информация_о_привлеченных_специалистах()
            {
                Специалисты = new Специалист[0]
            };

            var listSpec = new List<Специалист>();

            var currTemMember = dataBuffer.ManagerProcedureTeamDS;

            if (!currTemMember.ManagerProcedureTeam.Any())
            {
                return teamInfo;
            }

            decimal amountTotalOne = 0;
            decimal amountTotalMonth = 0;
            decimal amountTotalQuarter = 0;
            decimal amountTotalHour = 0;

            foreach (var row in currTemMember.ManagerProcedureTeam)
            {
                if (!row.Isdoc_dateNull() && dateReport != null)
                {
                    var docDate = row.doc_date;
                    if (docDate > dateReport)
                        continue;
                }

                // 14.03.2022 Нельзя фильтровать по дате, т.к. вознаграждение может начаться до периода отчета:
                // - договор закл 21.02.2022 с датой начала 15.01.2022;
                // - дата начала периода отчета 01.03.2022.

                var fio = string.Empty;
                if (!row.is_organization)
                {
                    string firstName = !row.IsfirstnameNull() ? row.firstname : string.Empty;
                    string middleName = !row.IsmiddlenameNull() ? row.middlename : string.Empty;
                    fio = (!row.IslastnameNull() ? row.lastname : string.Empty) + " " + firstName + " " + middleName;
                }
                else
                {
                    fio = !row.IslastnameNull() ? row.lastname : string.Empty;
                }
                IEnumerable<AdditionalContractInfo> addList = null;
                if (!row.Isadditional_contractNull() && !string.IsNullOrEmpty(row.additional_contract))
                {
                    //строку из БД преобразуем в список класса AdditionalContractInfo
                    addList = JsonConvert.DeserializeObject<IEnumerable<AdditionalContractInfo>>(row.additional_contract);
                }

                // Here the FixedSum default is written into the buffer's own row, so later readers
                // of the same buffer see FixedSum instead of null.
                if (row.Ispayment_typeNull())
                {
                    row.payment_type = (int)DBCommon.PaymentType.FixedSum;
                }

                if (row.payment_type == (long)DBCommon.PaymentType.HourlyPay)
                {
                    amountTotalHour += !row.IsamountNull() ? row.amount : 0;
                }
                else if (row.payment_type == (long)DBCommon.PaymentType.FixedSum)
                {
                    if (!row.IsregularityNull() && row.regularity == (long)DBCommon.ContractRegularity.Quarterly)
                    {
                        amountTotalQuarter += !row.IsamountNull() ? row.amount : 0;
                    }
                    else if (!row.IsregularityNull() && row.regularity == (long)DBCommon.ContractRegularity.Monthly)
                    {
                        amountTotalMonth += !row.IsamountNull() ? row.amount : 0;
                    }
                    else
                    {
                        amountTotalOne += !row.IsamountNull() ? row.amount : 0;
                    }
                }

                if (addList != null)
                {
                    foreach (var item in addList)
                    {
                        var type = item.PaymentType;

                        decimal amount;
                        if (Decimal.TryParse(item.Amount, out amount))
                        {
                            if (type == DBCommon.PaymentTypeName(DBCommon.PaymentType.HourlyPay))
                            {
                                amountTotalHour += amount;
                            }
                            else if (type == DBCommon.PaymentTypeName(DBCommon.PaymentType.FixedSum))
                            {
                                if (item.Regularity == DBCommon.ContractRegularityName(DBCommon.ContractRegularity.Quarterly))
                                {
                                    amountTotalQuarter += amount;
                                }
                                else if (item.Regularity == DBCommon.ContractRegularityName(DBCommon.ContractRegularity.Monthly))
                                {
                                    amountTotalMonth += amount;
                                }
                                else
                                {
                                    amountTotalOne += amount;
                                }
                            }
                        }
                    }
                }

                listSpec.Add(new Специалист()
                {
                    Тип = row.is_organization ? "Организация" : "Специалист",
                    Аккредитация = !row.IsaccreditationNull() ? row.accreditation : string.Empty,
                    Наименование = fio.Trim(),
                    ИНН = row.is_organization ? (!row.IsinnNull() ? row.inn : string.Empty) : string.Empty,
                    Договор = new ДоговорСпециалиста()
                    {
                        Наименование = !row.Isdoc_kindNull() ? row.doc_kind : string.Empty,
                        Номер = !row.Isdoc_numberNull() ? row.doc_number : string.Empty,
                        Дата = !row.Isdoc_dateNull() ? XMLModelDateHelper.GetDateString(row.doc_date) : string.Empty,
                        Срок = new СрокиПоДоговру()
                        {
                            Начало = !row.Isstarting_dateNull() ? XMLModelDateHelper.GetDateString(row.starting_date) : string.Empty,
                            Конец = new ЗавершениеДоговора()
                            {
                                Дата = !row.Isexpiration_dateNull() ? XMLModelDateHelper.GetDateString(row.expiration_date) : string.Empty,
                                Событие = !row.Isexpiration_descNull() ? row.expiration_desc : string.Empty
                            }
                        },
                        Сведения_о_договоре = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(row),
                        Доп_соглашения = row.Isadditional_contractNull() ? new ДопСоглашение[0] : CollectAddDocData(addList, row),
                        Расторжение_договора = ManagerProcedureTeamBO.GetInfoOnTerminationOfContract(row)
                    },
                    Оплата = new ПлатежнаяИнформация()
                    {
                        Размер = !row.IsamountNull() ? Convert.ToString(row.amount) : string.Empty,
                        Вид_начисления = !row.IsregularityNull() ? Convert.ToString(row.regularity) : string.Empty,
                        Источник = !row.Isfounding_sourceNull() ? row.founding_source : string.Empty,
                        Сведения_об_оплате = ManagerProcedureTeamBO.SafeGetContractAmount(row).Trim()
                    },
                    Вид_расходов = ManagerProcedureTeamBO.SafeGetPaymentSource(row),
                    Характер_услуг = !row.IsdescriptionNull() ? row.description : string.Empty,
                    Дата_судебного_акта = !row.Iscourt_dateNull() ? XMLModelDateHelper.GetDateString(row.court_date) : string.Empty,
                    Признак_физического_лица = !row.is_organization
                });
            }

            teamInfo.Специалисты = listSpec.ToArray();
            if (amountTotalOne != 0)
            {
                teamInfo.Размер_итого_единовременно = string.Format("Единовременно: {0:#,#.00} руб.", amountTotalOne);
            }
            if (amountTotalMonth != 0)
            {
                teamInfo.Размер_итого_месяц = string.Format("Ежемесячно: {0:#,#.00} руб.", amountTotalMonth);
            }
            if (amountTotalQuarter != 0)
            {
                teamInfo.Размер_итого_квартал = string.Format("Ежеквартально: {0:#,#.00} руб.", amountTotalQuarter);
            }
            if (amountTotalHour != 0)
            {
                teamInfo.Размер_итого_час = string.Format("Почасовая оплата: {0:#,#.00} руб.", amountTotalHour);
            }

            return teamInfo;
        }

        /// <summary>
        /// Turns each parsed agreement into a title "№ number от date" followed by the reason
        /// suffix. It also builds a payment description from the agreement's own amount, type and
        /// regularity. A null list gives an empty array.
        /// </summary>
        static private ДопСоглашение[] CollectAddDocData(IEnumerable<AdditionalContractInfo> addList, ManagerProcedureTeamRow row)
        {
            var addDocDatas = new List<ДопСоглашение>();
            if (addList != null)
            {
                foreach (var item in addList)
                {
                    addDocDatas.Add(new ДопСоглашение()
                    {
                        Наименование = String.Format("№ {0} от {1}{2}", item.NumberContract, item.DateContract, CollectAddDocReason(item, row)),
                        Оплата = ManagerProcedureTeamBO.SafeGetAdditionalContractAmount(item.Amount, item.PaymentType, item.Regularity).Trim()
                    });
                }
            }

            return addDocDatas.ToArray();
        }

        /// <summary>
        /// Builds the reason suffix for an agreement title by comparing the agreement with the main
        /// contract. The result starts with a space and is wrapped in parentheses, or is empty when
        /// neither change applies.
        /// </summary>
        static private string CollectAddDocReason(AdditionalContractInfo addContract, ManagerProcedureTeamRow contract)
        {
            string serviceRates = String.Empty;
            string duration = String.Empty;

            //величина вознаграждения изменилась
            decimal amountContract = 0;
            if (!contract.IsamountNull())
            {
                amountContract = contract.amount;
            }

            decimal amountAddContract = 0;
            if (!String.IsNullOrEmpty(addContract.Amount))
            {
                Decimal.TryParse(addContract.Amount, out amountAddContract);
            }

            // A change is reported only when both amounts are nonzero and differ. A null contract
            // amount, or a missing or unparseable agreement amount, stays 0 and reports nothing.
            // Example: contract 10000 and agreement "12000" give "с " plus DateStart as stored
            // plus " изменен размер вознаграждения".
            if(amountContract != 0 && amountAddContract != 0 && amountContract != amountAddContract)
            {
                serviceRates = "с " + addContract.DateStart + " изменен размер вознаграждения";
            }

            //Изменена продолжительность договора
            var dateFinish = String.Empty;
            // Any DateFinish that parses yields the extension phrase; the contract's own
            // expiration date is not consulted. A failed parse leaves finish at DateTime.MinValue,
            // so nothing is added.
            var finish = DateTime.MinValue;
            if (!String.IsNullOrEmpty(addContract.DateFinish))
            {
                DateTime.TryParse(addContract.DateFinish, out finish);
            }
            if (finish != DateTime.MinValue)
            {
                dateFinish = "срок действия договора продлен до " + addContract.DateFinish;
            }

            //Причины заключения доп. соглашения
            var addInfo = String.Empty;
            // With both parts set, the result is " (rates, finish)". With only one part, that part
            // stands alone in parentheses. The else branch appends dateFinish, which is empty when
            // only serviceRates is set.
            if (!String.IsNullOrEmpty(serviceRates) || !String.IsNullOrEmpty(dateFinish))
            {
                addInfo = " (";
                if (!String.IsNullOrEmpty(serviceRates))
                {
                    addInfo += serviceRates;
                }
                if (!String.IsNullOrEmpty(serviceRates) && !String.IsNullOrEmpty(dateFinish))
                {
                    addInfo = addInfo + ", " + dateFinish;
                }
                else
                {
                    addInfo += dateFinish;
                }
                addInfo += ")";
            }
            return addInfo;
        }
    }
}
