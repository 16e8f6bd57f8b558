/*
 * Builds the receivables section of a manager procedure report. BuildDebtorReport reads the
 * debtor-debt rows filtered with "in_report". For procedures on individuals, it also reads
 * personal-property receivables that are flagged as not sold. Every sum is scaled by one divisor
 * and formatted with one format string. Helpers turn each row's JSON columns (claim, court,
 * enforcement documents, debtor bankruptcy, sale, deductions) into a Russian comment, and into
 * structured claim and hearing objects. After all items are collected, CalculateItemsPercent
 * parses the formatted sums back and writes each share of the total, so it has to run last.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain.DebtorDebt;
using GARTARO.PersonalProperty.Core;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using DeptorsDebtRow = OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow;

namespace DebtorAccountsData
{
    class DebtReportBuilder
    {
        /// <summary>
        /// Compared with the "accounts_receivable_status" value of personal-property JSON. Equals
        /// on the deserialized object matches only when that JSON value is the string form, not a
        /// number.
        /// </summary>
        private const string cAccountsReceivableStatusInWork = "1";
        private const string cAccountsReceivableStatusCourtDecision = "3";

        /// <summary>
        /// Amounts are divided by divisor, and every sum, including the totals, is formatted with
        /// the same format string, so all columns use one unit.
        /// </summary>
        public static СведенияОДебиторке BuildDebtorReport(ManagerProcedureDS.ManagerProcedureRow mainRow)
        {
            var list = new List<ДебиторскаяЗадолженность>();

            // The procedure id decides which thousand-unit setting applies and whether
            // personal-property receivables are appended.
            var procedure_id = mainRow.procedure_id;
            double sum = 0;
            double sumFromCollecting = 0;
            int divisor = 1;
            string format = "{0:#,0.00}";

            var procedureForPhysical = OBVEVO.Data.DBCommon.ProcedureForPhysical(procedure_id);
            // Individuals and other debtors have separate settings. When the applicable one is on,
            // amounts are shown in thousands with three decimals. For example, 1234567 becomes
            // 1234.567, written with the current culture's separators.
            if ((!procedureForPhysical && Settings.Instance.AIsUnitThousand) ||
                (procedureForPhysical && Settings.Instance.AIsUnitThousandPhysical))
            {
                divisor = 1000;
                format = "{0:#,0.000}";
            }

            // Only rows matching the "in_report" filter are listed. A null Summ counts as 0.
            var dtDeptorsDebt = DeptorDebtsBO.GetFiltered(mainRow.manproc_id, "in_report").DeptorsDebt;

            foreach (DeptorsDebtRow dr in dtDeptorsDebt)
            {
                double d = (dr.IsSummNull() ? 0 : dr.Summ) / divisor;
                double ExecListSum = GetDebitorSumFormCollecting(dr, divisor);

                list.Add(new ДебиторскаяЗадолженность
                {
                    Дебитор = dr.DebitorName,
                    Сумма = string.Format(format, d),
                    Доля_в_общей_задолженности = string.Empty,
                    Сумма_от_взыскания = string.Format(format, ExecListSum),
                    Примечание = GetDebitorComment(dr),
                    ИНН = !dr.IsinnNull() ? dr.inn : "",
                    Заседание_суда = ExtractДанныеОЗаседанииСуда(dr),
                    Претензия = ExtractДанныеОПретензии(dr)
                });
                // Totals accumulate the already-divided values, so they are in the same unit as
                // each row.
                sum += d;
                sumFromCollecting += ExecListSum;

            }

            #region Дебиторка физ.лиц

            // дебиторка физ.лиц
            if (procedureForPhysical)
            {
                // Receivables of individuals are stored as personal property with a JSON ItemInfo.
                // The dictionary indexer is used, so the keys read below must exist in every
                // item's JSON.
                var items = new PersonalPropertyController(DB.g_Connection).GetPersonalPropertyListByGroup(mainRow.manproc_id, PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP);

                foreach (var item in items)
                {
                    var obj = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                    // Only items flagged object_not_sale enter the report. An empty cost leaves
                    // the amount at 0.
                    if (Convert.ToBoolean(obj["object_not_sale"]))
                    {
                        // задолженность - полная
                        double d = 0, ExecListSum = 0;
                        if (!string.IsNullOrEmpty(obj["cost"].ToString()))
                            d = (Convert.ToDouble(obj["cost"]) / divisor);

                        // задолженность от взыскания
                        if (obj["accounts_receivable_status"].Equals(cAccountsReceivableStatusInWork) || obj["accounts_receivable_status"].Equals(cAccountsReceivableStatusCourtDecision))
                        {
                            if (!string.IsNullOrEmpty(obj["object_sale_value"].ToString()))
                                ExecListSum = (Convert.ToDouble(obj["object_sale_value"]) / divisor);
                        }

                        var comment = string.Empty;
                        if (Convert.ToBoolean(obj["show_description"]))
                        {
                            comment = obj["description"].ToString();
                        }

                        // These entries carry no INN, hearing or claim data; only the name, sums
                        // and the optional description are set.
                        list.Add(new ДебиторскаяЗадолженность
                        {
                            Дебитор = obj["name"].ToString(),
                            Сумма = string.Format(format, d),
                            Сумма_от_взыскания = string.Format(format, ExecListSum),
                            Примечание = comment
                        });

                        sum += d;
                        sumFromCollecting += ExecListSum;
                    }
                }
            }

            #endregion

            // Shares need the final total, so they are computed after both sources have been
            // added.
            CalculateItemsPercent(list, sum);

            return new СведенияОДебиторке()
            {
                Дебиторка = list.ToArray(),
                Сумма_задолженности = string.Format(format, sum),
                Размер_средств_от_взыскания = string.Format(format, sumFromCollecting)
            };
        }

        /// <summary>
        /// The recovered amount is repaid sum plus exact sum plus the sale price. For example, 1000
        /// + 500 + 2000 with divisor 1000 gives 3.5.
        /// </summary>
        private static double GetDebitorSumFormCollecting(DeptorsDebtRow drDeptorsDebt, int divisor)
        {
            // Each part defaults to 0 when its column is null. A sale counts only when its JSON
            // parses to a non-null object that is marked sold and has a non-empty SoldSum.
            double sum = 0;
            double exact = 0;
            double sold = 0;

            if (!drDeptorsDebt.Issum_repaid_debtorNull())
            {
                sum = drDeptorsDebt.sum_repaid_debtor;
            }

            if (!drDeptorsDebt.IsExactSummNull())
            {
                exact = drDeptorsDebt.ExactSumm;
            }

            // если дебиторка продана - информацию о ее продаже прибавляем к сумме
            if (!drDeptorsDebt.Isdebt_saleNull())
            {
                var debtSaleData = JsonConvert.DeserializeObject<DebtSaleData>(drDeptorsDebt.debt_sale);
                if (debtSaleData != null && debtSaleData.IsSold && !string.IsNullOrEmpty(debtSaleData.SoldSum))
                {
                    sold += Convert.ToDouble(debtSaleData.SoldSum);
                }
            }

            return (sum + exact + sold) / divisor;
        }

        /// <summary>
        /// Sections are appended in a fixed order: claim, court, enforcement documents, debtor
        /// bankruptcy, sale, written-off amounts, then the free comment. Each section appears only
        /// when its column is non-null and not "". Each of the first five sections ends with
        /// "&lt;br&gt;".
        /// </summary>
        private static string GetDebitorComment(DeptorsDebtRow drDeptorsDebt)
        {
            string comment = string.Empty;

            if (!drDeptorsDebt.Isdebt_pretenzionNull() && drDeptorsDebt.debt_pretenzion != string.Empty)
            {
                comment = $"{comment}{GetDebtPretenzionComment(drDeptorsDebt.debt_pretenzion)}<br>";
            }
            if (!drDeptorsDebt.Isdebt_courtNull() && drDeptorsDebt.debt_court != string.Empty)
            {
                comment = $"{comment}{GetDebtCourtComment(drDeptorsDebt)}<br>";
            }
            if (!drDeptorsDebt.Isdebt_executive_documentsNull() && drDeptorsDebt.debt_executive_documents != string.Empty)
            {
                comment = $"{comment}{GetExecutiveDocumentsComment(drDeptorsDebt, drDeptorsDebt.debt_executive_documents)}<br>";
            }
            if (!drDeptorsDebt.Isdebtor_bankruptcyNull() && drDeptorsDebt.debtor_bankruptcy != string.Empty)
            {
                comment = $"{comment}{GetDebitorBankruptcyComment(drDeptorsDebt.debtor_bankruptcy)}<br>";
            }
            if (!drDeptorsDebt.Isdebt_saleNull() && drDeptorsDebt.debt_sale != string.Empty)
            {
                comment = $"{comment}{GetDebtSaleComment(drDeptorsDebt.debt_sale)}<br>";
            }
            // Written-off entries appear only when sum_debited is positive, and the listing comes
            // from deduct_json.
            if (!drDeptorsDebt.Issum_debitedNull() && drDeptorsDebt.sum_debited > 0)
            {
                comment = $"{comment}<br/><b>Списано:</b><br/>{GetDeductCommentAndSummAsString(drDeptorsDebt)}";
            }
            // The free comment is separated by "<br/>" only when earlier sections produced text.
            if (!drDeptorsDebt.IscommentNull())
            {
                if (!string.IsNullOrEmpty(comment))
                    comment += "<br/>";
                comment = $"{comment}{drDeptorsDebt.comment}";
            }

            return FormatCommentMaxLine(comment);
        }

        /// <summary>
        /// Only "&lt;br/&gt;" is swapped for a newline before StringUtils.FormatTextWithLongWord is
        /// called with 35. The "&lt;br&gt;" separators do not match that pattern and pass through
        /// unchanged. Every newline in the returned text, including the "\n" before the notes
        /// sections, comes back as "&lt;br/&gt;".
        /// </summary>
        private static string FormatCommentMaxLine(string comment)
        {
            if (string.IsNullOrEmpty(comment))
                return string.Empty;

            comment = comment.Replace("<br/>", "\n");
            comment = StringUtils.FormatTextWithLongWord(comment, 35);
            comment = comment.Replace("\n", "<br/>");

            return comment;
        }

        /// <summary>
        /// The text starts with the sending part when the claim was sent. Next comes either the
        /// answer part with an optional confirmed sum, or, for a sent claim without an answer, the
        /// no-answer sentence. A final period is added only when some text exists. Notes are
        /// appended on a new line when flagged for display, even if the rest is empty.
        /// </summary>
        private static string GetDebtPretenzionComment(string pretenzionJson)
        {
            var result = string.Empty;

            var pretenzion = new JavaScriptSerializer().Deserialize<DebtPretenzionInfoData>(pretenzionJson);

            if (pretenzion.IsSend)
            {
                result = $"Направлена претензия";
                if (!string.IsNullOrEmpty(pretenzion.SendDate))
                {
                    result = $"{result} {pretenzion.SendDate} г.";
                }
            }

            if (pretenzion.IsAnswerReceived)
            {
                if (!string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    result = $"{result} {pretenzion.AnswerReceivedDate} г. получен ответ";
                }
                if (string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    result = $"{result} получен ответ";
                }

                if (!string.IsNullOrEmpty(pretenzion.ApprovedSumm))
                    result = $"{result}. Дебитор подтвердил задолженность на сумму {pretenzion.ApprovedSumm} рублей";
            }
            else if (pretenzion.IsSend)
            {
                result = $"{result}. До настоящего времени ответ дебитора не получен";
            }
            if (!string.IsNullOrEmpty(result))
            {
                result = $"{result}.";
            }
            if (pretenzion.IsNotesShown && !string.IsNullOrEmpty(pretenzion.Notes))
                result = $"{result}\nПримечание: {pretenzion.Notes}";


            return result;
        }

        /// <summary>
        /// Returns null when there is no claim JSON. Dates that DateTime.TryParse rejects under the
        /// current culture become null. ApprovedSumm that fails double.TryParse becomes 0, because
        /// TryParse sets its out value to 0 on failure.
        /// </summary>
        private static Претензия ExtractДанныеОПретензии(DeptorsDebtRow drDeptorsDebt)
        {
            if (drDeptorsDebt.Isdebt_pretenzionNull() || string.IsNullOrEmpty(drDeptorsDebt.debt_pretenzion))
                return null;

            var result = new Претензия();

            var pretenzion = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(drDeptorsDebt.debt_pretenzion);

            result.Отправлена = pretenzion.IsSend;
            result.Ответ_получен = pretenzion.IsAnswerReceived;
            DateTime tempDateTime;
            if (DateTime.TryParse(pretenzion.SendDate, out tempDateTime))
                result.Дата_отправки = tempDateTime.Date;
            else
                result.Дата_отправки = null;
            if (DateTime.TryParse(pretenzion.AnswerReceivedDate, out tempDateTime))
                result.Дата_получения_ответа = tempDateTime.Date;
            else
                result.Дата_получения_ответа = null;
            double tempDouble;
            double.TryParse(pretenzion.ApprovedSumm, out tempDouble);
            result.Подтвержденная_сумма = tempDouble;
            result.Примечания = pretenzion.Notes;

            return result;
        }

        /// <summary>
        /// Returns null when there is no court JSON. The date fields follow the same
        /// TryParse-or-null rule as the claim.
        /// </summary>
        private static Заседание_суда ExtractДанныеОЗаседанииСуда(DeptorsDebtRow drDeptorsDebt)
        {
            if (drDeptorsDebt.Isdebt_courtNull() || string.IsNullOrEmpty(drDeptorsDebt.debt_court))
                return null;

            var result = new Заседание_суда();

            var court = JsonConvert.DeserializeObject<DebtCourtData>(drDeptorsDebt.debt_court);

            result.Иск_направлен = court.IsSend;
            result.Назначено = court.IsCourtHearingScheduled;
            DateTime tempDateTime;
            if (DateTime.TryParse(court.SendDate, out tempDateTime))
                result.Дата_отправления_иска = tempDateTime.Date;
            else
                result.Дата_отправления_иска = null;
            if (DateTime.TryParse(court.CourtHearingDate, out tempDateTime))
                result.Дата_заседания = tempDateTime.Date;
            else
                result.Дата_заседания = null;
            TimeSpan tempTimeSpan;
            // Hours come from TotalHours, so a span longer than a day is not wrapped. For example,
            // "1.02:30:00" parses to 26.5 hours and is written "26:30:00".
            if (TimeSpan.TryParse(court.CourtHearingTime, out tempTimeSpan))
                result.Время_заседания = $"{Math.Truncate(tempTimeSpan.TotalHours):00}:{tempTimeSpan.Minutes:00}:{tempTimeSpan.Seconds:00}";
            else
                result.Время_заседания = null;
            result.Наименование_суда = court.CourtTitle;
            result.Номер_дела = court.CaseNumber;
            result.Примечание = court.Notes;

            return result;
        }

        /// <summary>
        /// The text has two optional parts: the claim being sent to the court, then the scheduled
        /// hearing. Within the hearing part, "Назначено судебное заседание" is written once, by
        /// whichever of case number, date or time comes first.
        /// </summary>
        private static string GetDebtCourtComment(DeptorsDebtRow drDeptorsDebt)
        {
            var result = string.Empty;
            if (drDeptorsDebt.Isdebt_courtNull() || string.IsNullOrEmpty(drDeptorsDebt.debt_court))
                return result;

            var court = JsonConvert.DeserializeObject<DebtCourtData>(drDeptorsDebt.debt_court);
            if (court.IsSend)
            {
                result = "Исковое заявление направлено";

                if (!string.IsNullOrEmpty(court.CourtTitle))
                {
                    result = $"{result} в {court.CourtTitle}";
                }

                if (!string.IsNullOrEmpty(court.SendDate))
                {
                    result = $"{result} {court.SendDate} г.";
                }
                else
                    result += ".";
            }

            if (court.IsCourtHearingScheduled)
            {
                if (!string.IsNullOrEmpty(court.CaseNumber))
                {
                    if (!string.IsNullOrEmpty(result))
                        result += " ";
                    result = $"{result}По делу № {court.CaseNumber} назначено судебное заседание";
                }

                if (!string.IsNullOrEmpty(court.CourtHearingDate))
                {
                    if (!string.IsNullOrEmpty(result))
                        result += " ";
                    if (string.IsNullOrEmpty(court.CaseNumber))
                    {
                        result += "Назначено судебное заседание";
                    }
                    result = $"{result} на {court.CourtHearingDate} г.";
                }

                if (!string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    if (!string.IsNullOrEmpty(result))
                        result += " ";
                    if (string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate))
                    {
                        result += "Назначено судебное заседание";
                    }
                    result = $"{result} в {court.CourtHearingTime}";
                }
                // A closing period is needed only after a case number without a date, or after a
                // time. A date without a time already ends with " г.".
                if ((!string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate)) || !string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    result += ".";
                }
            }
            if (court.IsNotesShown && !string.IsNullOrEmpty(court.Notes))
                result = $"{result}\nПримечание: {court.Notes}";


            return result;
        }

        /// <summary>
        /// Up to three sentences are built: the writ received, proceedings opened, and proceedings
        /// completed. They are joined with "&lt;br/&gt;", which FormatCommentMaxLine turns into
        /// line breaks. Notes follow on a new line when shown.
        /// </summary>
        private static string GetExecutiveDocumentsComment(DeptorsDebtRow drDeptorsDebt, string executiveDocumentsJson)
        {
            var result = string.Empty;

            var executiveDocuments = new JavaScriptSerializer().Deserialize<DebtExecutiveDocumentsData>(executiveDocumentsJson);

            if (executiveDocuments.IsExecutiveListReceived)
            {
                result = $"Получен исполнительный лист";
                if (!string.IsNullOrEmpty(executiveDocuments.DocSeries))
                {
                    result = $"{result} {executiveDocuments.DocSeries}";
                }
                if (!string.IsNullOrEmpty(executiveDocuments.DocNumber))
                {
                    result = $"{result} {executiveDocuments.DocNumber}";
                }
                if (!string.IsNullOrEmpty(executiveDocuments.DocDate))
                {
                    result = $"{result} от {executiveDocuments.DocDate} г.";
                }
                if (!string.IsNullOrEmpty(executiveDocuments.ExecutiveListSum))
                {
                    int excSum;
                    // Spaces are removed so that "10 000" parses as 10000. A value that still
                    // fails, such as one with a decimal part, gives 0 to GetWordEnding, while the
                    // original text is still printed.
                    int.TryParse(executiveDocuments.ExecutiveListSum.Replace(" ", ""), out excSum);
                    result = $"{result} на сумму {executiveDocuments.ExecutiveListSum} {WordEnding.Rubs.GetWordEnding(excSum)}";
                }
                result = $"{result}.";
            }

            if (executiveDocuments.IsEnforcementProceedingsInitiated)
            {
                if (!string.IsNullOrEmpty(result))
                    result = $"{result}<br/>";

                if (!string.IsNullOrEmpty(executiveDocuments.DateOfInitiationOfEnforcementProceedings))
                {
                    result = $"{result} {executiveDocuments.DateOfInitiationOfEnforcementProceedings} г.";
                }
                result = $"{result} возбуждено исполнительное производство";
                if (!string.IsNullOrEmpty(executiveDocuments.NumberOfEnforcementProceedings))
                {
                    result = $"{result} № {executiveDocuments.NumberOfEnforcementProceedings}";
                }

                result = $"{result}.";
            }

            if (executiveDocuments.IsEnforcementProceedingsCompleted)
            {
                if (!string.IsNullOrEmpty(result))
                    result = $"{result}<br/>";

                result = $"{result}Постановлением судебного пристава-исполнителя";
                if (!string.IsNullOrEmpty(executiveDocuments.DateOfCompletionOfTheEnforcementProceedings))
                {
                    result = $"{result} {executiveDocuments.DateOfCompletionOfTheEnforcementProceedings} г.";
                }
                result = $"{result} исполнительное производство окончено на основании";
                if (!string.IsNullOrEmpty(executiveDocuments.EndReason))
                {
                    result = $"{result} {executiveDocuments.EndReason}";
                }
                else
                {
                    result = $"{result} ___________________________";
                }

                // The unpaid amount is the undivided string from GetDebitorSumWithDeduce.
                // int.TryParse rejects fractional strings such as "650.5", and the word ending is
                // then chosen for 0.
                string tempSumDebtor = GetDebitorSumWithDeduce(drDeptorsDebt);
                int intTempSumDebtor;
                int.TryParse(tempSumDebtor, out intTempSumDebtor);

                result = $"{result}, сумма непогашенной задолженности {tempSumDebtor} {WordEnding.Rubs.GetWordEnding(intTempSumDebtor)}.";
            }

            if (executiveDocuments.IsNotesShown && !string.IsNullOrEmpty(executiveDocuments.Notes))
                result = $"{result}\nПримечание: {executiveDocuments.Notes}";

            return result;
        }

        // ИНфо о дебиторке по банкротству
        private static string GetDebitorBankruptcyComment(string json)
        {
            var result = string.Empty;

            var debtorBankruptcy = new JavaScriptSerializer().Deserialize<DebitorBankruptcyData>(json);

            // Status codes outside the four cases leave the result empty, so only the registry
            // sentence or the notes can follow.
            switch (debtorBankruptcy.BankruptStatus)
            {
                case "1":
                    result = $"В отношении дебитора введена процедура Наблюдения.";
                    break;
                case "2":
                    result = $"В отношении дебитора введена процедура Конкурсного производства.";
                    break;
                case "3":
                    result = $"В отношении дебитора введена процедура Внешнего управления.";
                    break;
                case "4":
                    result = $"В отношении дебитора введена процедура Финансового оздоровления.";
                    break;
            }

            // When the claim to the register was sent, its date comes before the sentence, if the
            // date is present.
            if (debtorBankruptcy.IsIncludeInRegistrySend)
            {
                if (!string.IsNullOrEmpty(debtorBankruptcy.IncludeInRegistrySendDate))
                {
                    result = $"{result} {debtorBankruptcy.IncludeInRegistrySendDate} г.";
                }

                result = $"{result} направлено требование о включении в реестр требований кредиторов.";
            }

            if (debtorBankruptcy.IsNotesShown && !string.IsNullOrEmpty(debtorBankruptcy.Notes))
                result = $"{result}\nПримечание: {debtorBankruptcy.Notes}";

            return result;
        }

        // ИНфо о продаже дебиторки
        private static string GetDebtSaleComment(string json)
        {
            var result = string.Empty;

            var debtSale = new JavaScriptSerializer().Deserialize<DebtSaleData>(json);

            // Number, date and price are each appended only when present, and the sentence always
            // ends with a period.
            if (debtSale.IsSold)
            {
                result = $"Заключен договор уступки прав требования";
                if (!string.IsNullOrEmpty(debtSale.SoldDocNum))
                {
                    result = $"{result} № {debtSale.SoldDocNum}";
                }

                if (!string.IsNullOrEmpty(debtSale.SoldDate))
                {
                    result = $"{result} от {debtSale.SoldDate} г.";
                }
                if (!string.IsNullOrEmpty(debtSale.SoldSum))
                {
                    result = $"{result}, стоимость продажи составила {debtSale.SoldSum} рублей";
                }
                result = $"{result}.";
            }
            if (debtSale.IsNotesShown && !string.IsNullOrEmpty(debtSale.Notes))
                result = $"{result}\nПримечание: {debtSale.Notes}";

            return result;
        }



        /// <summary>
        /// The first loop finds the number of decimals needed so that the smallest non-zero share
        /// does not round to 0; it is never fewer than 3. The second loop writes every share with
        /// that precision, and the "0.#########" format drops trailing zeros. Amounts are read back
        /// from the formatted strings, so shares reflect the displayed rounding. Adding
        /// double.Epsilon makes a zero total give 0 rather than NaN for zero-amount items.
        /// </summary>
        private static void CalculateItemsPercent(List<ДебиторскаяЗадолженность> items, double fullSum)
        {
            int decimals = 3;

            foreach (var item in items)
            {
                var number = Convert.ToDouble(item.Сумма) / (fullSum + double.Epsilon) * 100;

                // For example, items of 999.999 and 0.001 out of 1000 give shares of 99.9999 and
                // 0.0001. The second share needs 4 decimals, so both are rounded to 4 and shown as
                // "99.9999%" and "0.0001%".
                int currentSigns = GetSignificantDecimals(number);
                if (currentSigns > decimals)
                {
                    decimals = currentSigns;
                }
            }

            foreach (var item in items)
            {
                var number = Convert.ToDouble(item.Сумма) / (fullSum + double.Epsilon) * 100;
                item.Доля_в_общей_задолженности = $"{Math.Round(number, decimals):0.#########}%";

            }
        }

        /// <summary>
        /// Returns the smallest count from 3 to 9 at which rounding leaves the value non-zero.
        /// Zero, and values that are still zero at 9 decimals, fall back to 3. For example, 0.0004
        /// rounds to 0 at 3 decimals and to 0.0004 at 4, so the result is 4.
        /// </summary>
        private static int GetSignificantDecimals(double fullSum)
        {
            if (fullSum == 0)
            {
                return 3;
            }
            int result = 3;
            while (Math.Round(fullSum, result) == 0)
            {
                if (result == 9)
                {
                    return 3;
                }

                result++;
            }
            return result;
        }

        /// <summary>
        /// Each part defaults to 0 when its column or deduct_json is null. The text comes from
        /// double.ToString in the current culture, without rounding.
        /// </summary>
        private static string GetDebitorSumWithDeduce(DeptorsDebtRow drDeptorsDebt)
        {
            double sum = 0;
            double exact = 0;
            double debtorSumm = 0;
            double deductModelTotal = 0;

            if (!drDeptorsDebt.Issum_repaid_debtorNull()) sum = drDeptorsDebt.sum_repaid_debtor;
            if (!drDeptorsDebt.IsExactSummNull()) exact = drDeptorsDebt.ExactSumm;
            if (!drDeptorsDebt.IsSummNull()) debtorSumm = drDeptorsDebt.Summ;

            if (!drDeptorsDebt.Isdeduct_jsonNull())
            {
                var deductModel = JsonConvert.DeserializeObject<DebtDeductModel>(drDeptorsDebt.deduct_json);
                deductModelTotal = deductModel.TotalAmount;
            }

            // The result is Summ - TotalAmount - repaid - exact. For example, 1000 - (100 + 200 +
            // 50) gives 650. The value is not divided by divisor.
            return (debtorSumm - (deductModelTotal + sum + exact)).ToString();
        }

        /// <summary>
        /// Lists each deduction as "amount руб, notes;&lt;br/&gt;". The last separator is replaced
        /// with a period, so two deductions of 100 "a" and 50 "b" give "100 руб, a;&lt;br/&gt;50
        /// руб, b.". A null deduct_json gives "".
        /// </summary>
        private static string GetDeductCommentAndSummAsString(DeptorsDebtRow drDeptorsDebt)
        {
            // Anonymous-type properties are read-only. The lambda therefore replaces the whole
            // captured object on each pass instead of changing Comment.
            var commentBuilder = new { Comment = string.Empty };

            if (drDeptorsDebt.Isdeduct_jsonNull())
            {
                return commentBuilder.Comment;
            }

            var deductModel = JsonConvert.DeserializeObject<DebtDeductModel>(drDeptorsDebt.deduct_json);

            deductModel.DeductList.ForEach(i =>
            {
                commentBuilder = new
                {
                    Comment = commentBuilder.Comment + i.Amount + " руб, " + i.Notes + ";<br/>"
                };
            });

            if (!string.IsNullOrEmpty(commentBuilder.Comment))
            {
                // Only the final separator is located, so the separators between earlier entries
                // remain.
                var lastSeparatorIndex = commentBuilder.Comment.LastIndexOf(";<br/>");
                if (lastSeparatorIndex == -1)
                {
                    return commentBuilder.Comment;
                }
                return commentBuilder.Comment.Remove(lastSeparatorIndex, ";<br/>".Length).Insert(lastSeparatorIndex, ".");
            }

            return commentBuilder.Comment;
        }
    }
}
