/*
 * Builds the report section on accounts receivable for one bankruptcy procedure. Collect reads the
 * procedure's debtor rows that pass the report filter and, when the procedure is flagged as joint
 * ownership, also adds personal-property items of the debtors-debt group. Every amount is divided
 * by the same divisor and printed with the same format string, and the two totals are summed along
 * the way. Note text comes from GetNotesForDebt, which chains the Get*Info helpers; each helper
 * turns one JSON column of the row into sentences, and FixLongWord then hyphenates long words.
 * SetPercentDebt runs last, because it needs the finished total and reads each row's formatted
 * Сумма back to work out its share.
 */
using AmaCore;
using App.CreditorDemands;
using App.Data4;
using App.Data5;
using App.Formats2;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain.DebtorDebt;
using CreditorRegistry;
using DataAccess;
using Dialogs2;
using Newtonsoft.Json;
using PersonalPropertyReports;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Сведения о дебиторской задолженности
    /// </summary>
    class DebtorDebtData
    {
        /// <summary>
        /// Статус дебиторской задолженности - Пени
        /// </summary>
        private const string DEBT_STATUS_PENALTY = "1";

        /// <summary>
        /// Статус дебиторской задолженности - Продажа
        /// </summary>
        private const string DEBT_STATUS_SELL = "3";

        /// <summary>
        /// Перечень дебиторской задолженности
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства</param>
        /// <returns>Сведения о дебиторской задолженности</returns>
        public static СведенияОДебиторке Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            var debtorDebts = new List<ДебиторскаяЗадолженность>();
            var guid = manProcRow.Guid;
            // totalSum adds up the scaled debt amounts and totalSums adds up the scaled recovered
            // amounts, from both sources.
            var totalSum = 0.0;
            var totalSums = 0.0;
            // dv and format always change together, so the divisor and the number of printed
            // decimals stay in step.
            int dv = 1;
            string format = "{0:#,0.00}";
            bool oninee = RecordHelper.IsJointOwnershipInDb(guid);
            // Amounts switch to thousands with three decimals when the config flag for the
            // joint-ownership result is set: UseAntialiasing without joint ownership,
            // UseHighContrast with it. For example, a balance of 1234567.8 becomes 1234.5678 and
            // prints as "1,234.568" under a culture that uses comma grouping.
            if (!oninee && AppConfig.GetInstance().UseAntialiasing || oninee && AppConfig.GetInstance().UseHighContrast)
            {
                dv = 1000;
                format = "{0:#,0.000}";
            }
            // Only debtor rows that pass the "in_report" filter are listed; Code fills the debtor
            // field and Notes fills ИНН.
            var debtorDebtRows = OrderDataAccess.FetchByIdFiltered(manProcRow.ManagerProcedure, "in_report").Debtors;
            foreach (DebtorsDataSet.DebtorsRow debtorDebtRow in debtorDebtRows)
            {
                // Balance counts as 0 when null here; the share later divides the formatted
                // Сумма, so the divisor applies to every amount before formatting.
                var debtSum = (debtorDebtRow.IsBalanceNull() ? 0 : debtorDebtRow.Balance) / dv;
                // GetPaidSum already divides by dv, so debtSum and debtPaidSum are in the same
                // unit when they are formatted and totalled.
                var debtPaidSum = GetPaidSum(debtorDebtRow, dv);
                // Доля_в_общей_задолженности starts empty because the share needs the total of
                // every row, which SetPercentDebt fills in after both loops.
                debtorDebts.Add(new ДебиторскаяЗадолженность
                {
                    Дебитор = debtorDebtRow.Code,
                    Сумма = string.Format(format, debtSum),
                    Доля_в_общей_задолженности = string.Empty,
                    Сумма_от_взыскания = string.Format(format, debtPaidSum),
                    Примечание = GetNotesForDebt(debtorDebtRow),
                    ИНН = debtorDebtRow.IsNotesNull() ? "" : debtorDebtRow.Notes,
                    Заседание_суда = GetDebtCourtInfoData(debtorDebtRow),
                    Претензия = GetDebtPretenzionInfoData(debtorDebtRow),
                });
                totalSum += debtSum;
                totalSums += debtPaidSum;
            }
            if (oninee)
            {
                // Personal-property items are read only for joint ownership; the service is built
                // with an empty Guid and queried by procedure and the debtors-debt group.
                ReportDataReader personalPropertyReader = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid));
                foreach (PersonalPropertyItem item in personalPropertyReader.GetItemsByGroup(manProcRow.ManagerProcedure, GroupIds.DebtorsDebtGroupId))
                {
                    // ItemInfo is a JSON object read into a loose dictionary, and a missing key
                    // such as "cost" or "name" makes the indexer throw KeyNotFoundException, which
                    // ends Collect.
                    Dictionary<string, object> value = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                    // Only items whose object_not_sale value converts to true are added; every
                    // other item is skipped and counts toward neither total.
                    if (Convert.ToBoolean(value["object_not_sale"]))
                    {
                        double debtSum = 0;
                        double saleSum = 0;
                        // An empty cost leaves the amount at 0; a filled cost is scaled by dv like
                        // the debtor rows.
                        if (!string.IsNullOrEmpty(value["cost"].ToString()))
                        { debtSum = Convert.ToDouble(value["cost"]) / dv; }

                        // The sale value counts as recovered only when accounts_receivable_status
                        // equals the string "1" or "3", the values held by DEBT_STATUS_PENALTY and
                        // DEBT_STATUS_SELL; any other status leaves saleSum at 0.
                        if (value["accounts_receivable_status"].Equals("1") || value["accounts_receivable_status"].Equals("3"))
                        {
                            if (!string.IsNullOrEmpty(value["object_sale_value"].ToString()))
                            { saleSum = Convert.ToDouble(value["object_sale_value"]) / dv; }
                        }

                        // These entries set no ИНН, court or claim data, so those fields keep
                        // their defaults, and the description is included only when
                        // show_description converts to true.
                        debtorDebts.Add(new ДебиторскаяЗадолженность
                        {
                            Дебитор = value["name"].ToString(),
                            Сумма = string.Format(format, debtSum),
                            Сумма_от_взыскания = string.Format(format, saleSum),
                            Примечание = (Convert.ToBoolean(value["show_description"]) ? value["description"].ToString() : string.Empty)
                        });
                        totalSum += debtSum;
                        totalSums += saleSum;
                    }
                }
            }
            // Shares are set only after totalSum covers both sources, so each percentage is
            // relative to the whole list.
            SetPercentDebt(debtorDebts, totalSum);
            // The totals are formatted from the unrounded scaled sums, so they can differ slightly
            // from the sum of the rounded row values.
            return new СведенияОДебиторке
            {
                Дебиторка = debtorDebts.ToArray(),
                Сумма_задолженности = string.Format(format, totalSum),
                Размер_средств_от_взыскания = string.Format(format, totalSums),
            };
        }

        /// <summary>
        /// Получить сумму оплаты
        /// </summary>
        /// <param name="row">строка</param>
        /// <returns>Сумма оплаты</returns>
        private static double GetPaidSum(DebtorsDataSet.DebtorsRow row, int division)
        {
            // The recovered amount is Ceiling plus Interest plus the sale price when the Category
            // JSON marks the debt as sold, with null columns counting as 0, all divided by
            // division. For example, Ceiling 300, Interest 200 and a sold sum "500" with division
            // 1000 give 1.0.
            double save = 0;
            double servicepay = 0;
            double saleSum = 0;

            if (!row.IsCeilingNull())
                save = row.Ceiling;

            if (!row.IsInterestNull())
                servicepay = row.Interest;


            if (!row.IsCategoryNull())
            {
                var saleModel = JsonConvert.DeserializeObject<DebtSaleData>(row.Category);
                if (saleModel != null && saleModel.IsSold && !string.IsNullOrEmpty(saleModel.SoldSum))
                {
                    saleSum += Convert.ToDouble(saleModel.SoldSum);
                }
            }
            return (save + servicepay + saleSum) / division;
        }

        
        /// <summary>
        /// Получить информацию о примечениях к дебиторке
        /// </summary>
        /// <param name="debtorDebtRow">Строка дебиторской задолженности</param>
        /// <returns>Информация о примечаниях дебиторской задолженности</returns>
        private static string GetNotesForDebt(DebtorsDataSet.DebtorsRow debtorDebtRow)
        {
            // Sections are added in a fixed order, each only when its column is non-null and
            // non-empty: claim work from Region, court work from Country, enforcement from
            // Currency, debtor bankruptcy from Tag and assignment from Category. Each section is
            // followed by "<br>".
            string debtInfoText = string.Empty;

            if (!debtorDebtRow.IsRegionNull() && debtorDebtRow.Region != string.Empty)
                debtInfoText = string.Format("{0}{1}<br>", debtInfoText, GetPretenzionInfo(debtorDebtRow.Region));

            if (!debtorDebtRow.IsCountryNull() && debtorDebtRow.Country != string.Empty)
                debtInfoText = string.Format("{0}{1}<br>", debtInfoText, GetDebtCourtInfo(debtorDebtRow));

            if (!debtorDebtRow.IsCurrencyNull() && debtorDebtRow.Currency != string.Empty)
                debtInfoText = string.Format("{0}{1}<br>", debtInfoText, GetExecutiveDocumentsInfo(debtorDebtRow, debtorDebtRow.Currency));

            if (!debtorDebtRow.IsTagNull() && debtorDebtRow.Tag != string.Empty)
                debtInfoText = string.Format("{0}{1}<br>", debtInfoText, GetDebitorBankruptcyInfo(debtorDebtRow.Tag));

            if (!debtorDebtRow.IsCategoryNull() && debtorDebtRow.Category != string.Empty)
                debtInfoText = string.Format("{0}{1}<br>", debtInfoText, GetDebtSaleInfo(debtorDebtRow.Category));

            // The written-off list is shown only when Limit is positive, but its entries come from
            // the Source JSON; it goes under its own bold heading.
            if (!debtorDebtRow.IsLimitNull() && debtorDebtRow.Limit > 0)
                debtInfoText = string.Format("{0}<br/><b>Списано:</b><br/>{1}", debtInfoText, GetDecuctList(debtorDebtRow));

            // City text is appended as it stands after a "<br/>" separator, and the separator is
            // skipped when the note is still empty, so the note never starts with a break.
            if (!debtorDebtRow.IsCityNull())
            {
                if (!string.IsNullOrEmpty(debtInfoText))
                    debtInfoText += "<br/>";
                debtInfoText = string.Format("{0}{1}", debtInfoText, debtorDebtRow.City);
            }
            // The joined HTML goes through FixLongWord, so the "\n" that the helpers put before
            // "Примечание:" also comes out as "<br/>".
            return FixLongWord(debtInfoText);
        }

        /// <summary>
        /// Обработка длинных слов в примечаниях
        /// </summary>
        /// <param name="text">Примечание</param>
        /// <returns>Примечание с обработанными длинными словами</returns>
        private static string FixLongWord(string text)
        {
            // An empty or null note returns early as an empty string, never null.
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            // Only the "<br/>" form is turned into a newline before HyphenateLongWords runs with a
            // limit of 35, so those breaks act as line ends during hyphenation.
            text = text.Replace("<br/>", "\n");
            text = TextUtils.HyphenateLongWords(text, 35);
            // Every newline comes back as "<br/>", including any that were plain "\n" in the
            // input.
            text = text.Replace("\n", "<br/>");
            return text;
        }


        /// <summary>
        /// Получить информацию о претензионной работе для требований дебиторки
        /// </summary>
        /// <param name="pretenzionDataJson">Данные претензионной работы в формате Json</param>
        /// <returns>Информация о претензионной работе для требований дебиторки</returns>
        private static string GetPretenzionInfo(string pretenzionDataJson)
        {
            // Builds one claim sentence from the Region JSON. For example, a sent claim with date
            // D, an answer received without a date and ApprovedSumm "500" give "Направлена
            // претензия D г. получен ответ. Дебитор подтвердил задолженность на сумму 500 рублей."
            string notesText = string.Empty;
            var serializer = new JavaScriptSerializer();
            var pretenzion = serializer.Deserialize<DebtPretenzionInfoData>(pretenzionDataJson);
            if (pretenzion.IsSend)
            {
                notesText = string.Format("Направлена претензия");
                // A null or empty SendDate adds no date, like the IsNullOrEmpty checks used
                // elsewhere.
                if (!string.IsNullOrEmpty(pretenzion.SendDate))
                {
                    notesText = string.Format(@"{0} {1} г.", notesText, pretenzion.SendDate);
                }
            }
            // The answer branch does not check IsSend, so an answer on a claim that was not sent
            // makes the text start with a space.
            if (pretenzion.IsAnswerReceived)
            {
                if (!string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    notesText = string.Format(@"{0} {1} г. получен ответ", notesText, pretenzion.AnswerReceivedDate);
                }
                if (string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    notesText = string.Format(@"{0} получен ответ", notesText);
                }
                if (!string.IsNullOrEmpty(pretenzion.ApprovedSumm))
                {
                    notesText = string.Format(@"{0}. Дебитор подтвердил задолженность на сумму {1} рублей", notesText, pretenzion.ApprovedSumm);
                }
            }
            else
            {
                // The no-answer phrase is added only for a sent claim; a claim neither sent nor
                // answered leaves the text empty.
                if (pretenzion.IsSend)
                {
                    notesText = string.Format(@"{0}. До настоящего времени ответ дебитора не получен", notesText);
                }
            }
            // The closing period is added only to non-empty text, so a result that holds only the
            // note does not start with ".".
            if (!string.IsNullOrEmpty(notesText))
            {
                notesText = string.Format(@"{0}.", notesText);
            }
            // Notes are appended after a "\n" only when IsNotesShown is set; otherwise they are
            // left out even if present.
            if (pretenzion.IsNotesShown && !string.IsNullOrEmpty(pretenzion.Notes))
            {
                notesText = string.Format(@"{0}{2}Примечание: {1}", notesText, pretenzion.Notes, "\n");
            }
            return notesText;
        }

        /// <summary>
        /// Получить информацию о претензионной поле таблицы
        /// </summary>
        /// <param name="row">Строка дебиторской задолженности</param>
        /// <returns>Информация о претензионной работе для требований дебиторки</returns>
        private static Претензия GetDebtPretenzionInfoData(DebtorsDataSet.DebtorsRow row)
        {
            // Returns null when Region is null or empty, so the report gets no claim object for
            // that debtor rather than an empty one.
            if (row.IsRegionNull() || string.IsNullOrEmpty(row.Region))
            {
                return null;
            }

            var _претензии = new Models.Претензия();
            var pretenzion = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(row.Region);
            _претензии.Отправлена = pretenzion.IsSend;
            _претензии.Ответ_получен = pretenzion.IsAnswerReceived;
            // Dates are parsed with the current culture; a missing or unparsable string leaves the
            // date null, and .Date drops any time part.
            if (DateTime.TryParse(pretenzion.SendDate, out var sendDate))
            {
                _претензии.Дата_отправки = sendDate.Date;
            }
            else
            {
                _претензии.Дата_отправки = null;
            }
            if (DateTime.TryParse(pretenzion.AnswerReceivedDate, out var answerReceivedDate))
            {
                _претензии.Дата_получения_ответа = answerReceivedDate.Date;
            }
            else
            {
                _претензии.Дата_получения_ответа = null;
            }
            // A missing or non-numeric ApprovedSumm yields 0, because TryParse sets its out value
            // to 0 on failure.
            double.TryParse(pretenzion.ApprovedSumm, out var approvedSumm);
            _претензии.Подтвержденная_сумма = approvedSumm;
            _претензии.Примечания = pretenzion.Notes;
            return _претензии;
        }

        /// <summary>
        /// Получить информацию о заседании суда в описании дебиторки
        /// </summary>
        /// <param name="row">Строка дебиторской задолженности</param>
        /// <returns>Информация о суде</returns>
        private static Заседание_суда GetDebtCourtInfoData(DebtorsDataSet.DebtorsRow row)
        {
            var заседание_суда = new Заседание_суда();
            // Returns null when Country is null or empty, which is also the case in which
            // GetDebtCourtInfo adds no court text.
            if (row.IsCountryNull() || string.IsNullOrEmpty(row.Country))
            {
                return null;
            }

            var court = JsonConvert.DeserializeObject<DebtCourtData>(row.Country);
            заседание_суда.Иск_направлен = court.IsSend;
            заседание_суда.Назначено = court.IsCourtHearingScheduled;
            if (DateTime.TryParse(court.SendDate, out var sendDate))
            {
                заседание_суда.Дата_отправления_иска = sendDate.Date;
            }
            else
            {
                заседание_суда.Дата_отправления_иска = null;
            }
            if (DateTime.TryParse(court.CourtHearingDate, out var заседание_суда_date))
            {
                заседание_суда.Дата_заседания = заседание_суда_date.Date;
            }
            else
            {
                заседание_суда.Дата_заседания = null;
            }
            // The time prints as whole hours, minutes and seconds, so the hours can pass 23: a
            // stored "1.02:30:00" gives "26:30:00". An unparsable time leaves the field null.
            if (TimeSpan.TryParse(court.CourtHearingTime, out var заседание_суда_time))
            {
                заседание_суда.Время_заседания = String.Format("{0:00}:{1:00}:{2:00}", Math.Truncate(заседание_суда_time.TotalHours), заседание_суда_time.Minutes, заседание_суда_time.Seconds);
            }
            else
            {
                заседание_суда.Время_заседания = null;
            }
            заседание_суда.Наименование_суда = court.CourtTitle;
            заседание_суда.Номер_дела = court.CaseNumber;
            заседание_суда.Примечание = court.Notes;
            return заседание_суда;
        }

        /// <summary>
        /// Получить информацию о судебной работе для требований дебиторки
        /// </summary>
        /// <param name="row">Строка дебиторской задолженности</param>
        /// <returns>Информация о судебной работе для требований дебиторки</returns>
        private static string GetDebtCourtInfo(DebtorsDataSet.DebtorsRow row)
        {
            // Text is built from the Country JSON in two parts, the claim filing and the scheduled
            // hearing, each only when its flag is set.
            string notesText = string.Empty;
            if (row.IsCountryNull() || string.IsNullOrEmpty(row.Country))
            {
                return notesText;
            }

            var court = JsonConvert.DeserializeObject<DebtCourtData>(row.Country);
            // For a filed claim with court title T and no send date, the text is "Исковое
            // заявление направлено в T."; with a send date D it ends "в T D г." instead.
            if (court.IsSend)
            {
                notesText = "Исковое заявление направлено";
                if (!string.IsNullOrEmpty(court.CourtTitle))
                {
                    notesText += " в " + court.CourtTitle;
                }
                if (!string.IsNullOrEmpty(court.SendDate))
                {
                    notesText += " " + court.SendDate + " г.";
                }
                else
                {
                    notesText += ".";
                }
            }
            // Hearing parts are joined with spaces. When there is no case number, the lead-in
            // "Назначено судебное заседание" is written once, by whichever of the date or the time
            // comes first.
            if (court.IsCourtHearingScheduled)
            {
                if (!string.IsNullOrEmpty(court.CaseNumber))
                {
                    if (!string.IsNullOrEmpty(notesText))
                    {
                        notesText += " ";
                    }
                    notesText += "По делу № " + court.CaseNumber + " назначено судебное заседание";
                }
                if (!string.IsNullOrEmpty(court.CourtHearingDate))
                {
                    if (!string.IsNullOrEmpty(notesText))
                    {
                        notesText += " ";
                    }
                    if (string.IsNullOrEmpty(court.CaseNumber))
                    {
                        notesText += "Назначено судебное заседание";
                    }
                    notesText += " на " + court.CourtHearingDate + " г.";
                }
                if (!string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    if (!string.IsNullOrEmpty(notesText))
                    {
                        notesText += " ";
                    }
                    if (string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate))
                    {
                        notesText += "Назначено судебное заседание";
                    }
                    notesText += " в " + court.CourtHearingTime;
                }
                // The closing period is added only when there is a time, or a case number without
                // a date. A case number with a date but no time gets no period here, because the
                // date part already ends with "г.".
                if ((!string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate)) || !string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    notesText += ".";
                }
            }
            if (court.IsNotesShown && !string.IsNullOrEmpty(court.Notes))
            {
                // The note is joined with "\n", which FixLongWord later turns into "<br/>".
                notesText = string.Format(@"{0}{2}Примечание: {1}", notesText, court.Notes, "\n");
            }
            return notesText;
        }

        /// <summary>
        /// Получить информацию об исполнительных документах для требований дебиторки
        /// </summary>
        /// <param name="debtorDebtRow">Строка дебиторской задолженности</param>
        /// <param name="executiveDocumentsDataJson">Данные исполнительного документа в формате Json</param>
        /// <returns>Информация об исполнительных документах для требований дебиторки</returns>
        private static string GetExecutiveDocumentsInfo(DebtorsDataSet.DebtorsRow debtorDebtRow, string executiveDocumentsDataJson)
        {
            // Builds up to three sentences from the Currency JSON: a received writ, the start of
            // enforcement proceedings and their completion.
            string notesText = string.Empty;
            var serializer = new JavaScriptSerializer();
            var executiveDocuments = serializer.Deserialize<DebtExecutiveDocumentsData>(executiveDocumentsDataJson);
            if (executiveDocuments.IsExecutiveListReceived)
            {
                notesText = string.Format(@"Получен исполнительный лист");
                if (!string.IsNullOrEmpty(executiveDocuments.DocSeries))
                {
                    notesText = string.Format(@"{0} {1}", notesText, executiveDocuments.DocSeries);
                }
                if (!string.IsNullOrEmpty(executiveDocuments.DocNumber))
                {
                    notesText = string.Format(@"{0} {1}", notesText, executiveDocuments.DocNumber);
                }
                if (!string.IsNullOrEmpty(executiveDocuments.DocDate))
                {
                    notesText = string.Format(@"{0} от {1} г.", notesText, executiveDocuments.DocDate);
                }
                if (!string.IsNullOrEmpty(executiveDocuments.ExecutiveListSum))
                {
                    // Spaces are stripped before int.TryParse, so a grouped sum such as "1 500"
                    // parses as 1500 when Pluralize picks the word form. A fractional or other
                    // non-integer text gives 0, while the original text is still printed.
                    int.TryParse(executiveDocuments.ExecutiveListSum.Replace(" ", ""), out var summaryRecoveryValue);
                    notesText = string.Format(@"{0} на сумму {1} {2}", notesText, executiveDocuments.ExecutiveListSum, PluralForm.SeptenaryForms().Pluralize(summaryRecoveryValue));
                }
                notesText = string.Format(@"{0}.", notesText);
            }
            // Each later part is preceded by "<br/>" only when text already exists; the initiation
            // date, when given, comes before the phrase with a leading space.
            if (executiveDocuments.IsEnforcementProceedingsInitiated)
            {
                if (!string.IsNullOrEmpty(notesText))
                {
                    notesText += "<br/>";
                }
                if (!string.IsNullOrEmpty(executiveDocuments.DateOfInitiationOfEnforcementProceedings))
                {
                    notesText += " " + executiveDocuments.DateOfInitiationOfEnforcementProceedings + " г.";
                }
                notesText += " возбуждено исполнительное производство";
                if (!string.IsNullOrEmpty(executiveDocuments.NumberOfEnforcementProceedings))
                {
                    notesText += " № " + executiveDocuments.NumberOfEnforcementProceedings;
                }
                notesText += ".";
            }
            if (executiveDocuments.IsEnforcementProceedingsCompleted)
            {
                if (!string.IsNullOrEmpty(notesText))
                {
                    notesText += "<br/>";
                }
                notesText += "Постановлением судебного пристава-исполнителя";
                if (!string.IsNullOrEmpty(executiveDocuments.DateOfCompletionOfTheEnforcementProceedings))
                {
                    notesText += " " + executiveDocuments.DateOfCompletionOfTheEnforcementProceedings + " г.";
                }
                notesText += " исполнительное производство окончено на основании";
                if (!string.IsNullOrEmpty(executiveDocuments.EndReason))
                {
                    notesText += " " + executiveDocuments.EndReason;
                }
                else
                {
                    // A missing end reason prints a run of underscores in its place.
                    notesText += " ___________________________";
                }

                // The unpaid remainder comes from GetCurrentSumm as raw text, not divided by
                // Collect's dv and not formatted. int.TryParse fails on a fractional remainder
                // such as "650.5", so Pluralize then gets 0.
                string debtSum = GetCurrentSumm(debtorDebtRow);
                int.TryParse(debtSum, out var debtValue);
                notesText += string.Format(@", сумма непогашенной задолженности {0} {1}.", debtSum, PluralForm.SeptenaryForms().Pluralize(debtValue));
            }
            if (executiveDocuments.IsNotesShown && !string.IsNullOrEmpty(executiveDocuments.Notes))
            {
                notesText = string.Format(@"{0}{2}Примечание: {1}", notesText, executiveDocuments.Notes, "\n");
            }
            return notesText;
        }

        /// <summary>
        /// Получить информацию о банкротстве дебитора для требований дебиторки
        /// </summary>
        /// <param name="bankruptcyDataJson">Данные о банкротстве дебитора в формате Json</param>
        /// <returns>Информация о банкротстве дебитора для требований дебиторки</returns>
        private static string GetDebitorBankruptcyInfo(string bankruptcyDataJson)
        {
            string notesText = string.Empty;
            var serializer = new JavaScriptSerializer();
            var debitorBankruptcy = serializer.Deserialize<DebitorBankruptcyData>(bankruptcyDataJson);
            // Each of the four status codes picks one fixed sentence naming the procedure; any
            // other status leaves the text empty.
            switch (debitorBankruptcy.BankruptStatus)
            {
                case "1":
                    notesText = string.Format(@"В отношении дебитора введена процедура Наблюдения.");
                    break;

                case "2":
                    notesText = string.Format(@"В отношении дебитора введена процедура Конкурсного производства.");
                    break;

                case "3":
                    notesText = string.Format(@"В отношении дебитора введена процедура Внешнего управления.");
                    break;

                case "4":
                    notesText = string.Format(@"В отношении дебитора введена процедура Финансового оздоровления.");
                    break;
            }
            // Without a status sentence, the registry-claim text starts with a space.
            if (debitorBankruptcy.IsIncludeInRegistrySend)
            {
                if (!string.IsNullOrEmpty(debitorBankruptcy.IncludeInRegistrySendDate))
                {
                    notesText = string.Format(@"{0} {1} г.", notesText, debitorBankruptcy.IncludeInRegistrySendDate);
                }
                notesText = string.Format(@"{0} направлено требование о включении в реестр требований кредиторов.", notesText);
            }
            if (debitorBankruptcy.IsNotesShown && !string.IsNullOrEmpty(debitorBankruptcy.Notes))
            {
                notesText = string.Format(@"{0}{2}Примечание: {1}", notesText, debitorBankruptcy.Notes, "\n");
            }
            return notesText;
        }

        /// <summary>
        /// Получить информацию об услугах дебитора для требований дебиторки
        /// </summary>
        /// <param name="debtSaleDataJson">Данные касаемо услуг дебитора в формате Json</param>
        /// <returns>Информация об услугах дебитора для требований дебиторки</returns>
        private static string GetDebtSaleInfo(string debtSaleDataJson)
        {
            string notesText = string.Empty;
            var serializer = new JavaScriptSerializer();
            var debtSale = serializer.Deserialize<DebtSaleData>(debtSaleDataJson);
            // Parts are added in the order number, date, price, each only when non-empty. For
            // example, number N and price "500" without a date give "Заключен договор уступки прав
            // требования № N, стоимость продажи составила 500 рублей.".
            if (debtSale.IsSold)
            {
                notesText = string.Format(@"Заключен договор уступки прав требования");
                if (!string.IsNullOrEmpty(debtSale.SoldDocNum))
                {
                    notesText = string.Format(@"{0} № {1}", notesText, debtSale.SoldDocNum);
                }
                if (!string.IsNullOrEmpty(debtSale.SoldDate))
                {
                    notesText = string.Format(@"{0} от {1} г.", notesText, debtSale.SoldDate);
                }
                if (!string.IsNullOrEmpty(debtSale.SoldSum))
                {
                    notesText = string.Format(@"{0}, стоимость продажи составила {1} рублей", notesText, debtSale.SoldSum);
                }
                notesText = string.Format(@"{0}.", notesText);
            }
            if (debtSale.IsNotesShown && !string.IsNullOrEmpty(debtSale.Notes))
            {
                notesText = string.Format(@"{0}{2}Примечание: {1}", notesText, debtSale.Notes, "\n");
            }
            return notesText;
        }

        /// <summary>
        /// Установка процента задолженности для конкретного должника
        /// </summary>
        /// <param name="debtorDebts">Перечень дебиторской задолженности</param>
        /// <param name="totalSum">Сумма задолженности</param>
        private static void SetPercentDebt(List<ДебиторскаяЗадолженность> debtorDebts, double totalSum)
        {
            // All rows share one precision: it starts at 3 decimals and rises to the largest count
            // any single share needs, so small shares still show a non-zero figure.
            int percentSignsCount = 3;
            foreach (var debtorDebt in debtorDebts)
            {
                int debtPercentSignsCount = GetPercentSignsCount(Convert.ToDouble(debtorDebt.Сумма) / (totalSum + double.Epsilon) * 100);
                if (debtPercentSignsCount > percentSignsCount)
                {
                    percentSignsCount = debtPercentSignsCount;
                }
            }
            foreach (var debtorDebt in debtorDebts)
            {
                var percentValue = Convert.ToDouble(debtorDebt.Сумма) / (totalSum + double.Epsilon) * 100;
                // Rounding to the shared count and then formatting with "0.#########" drops
                // trailing zeros. A share of 25.5 prints as "25.5%", and a share of 0.00042 with a
                // count of 4 prints as "0.0004%".
                debtorDebt.Доля_в_общей_задолженности = string.Format("{0:0.#########}%", Math.Round(percentValue, percentSignsCount));
            }
        }

        /// <summary>
        /// Получить кол-во символов после запятой в процентах
        /// </summary>
        /// <param name="percentValue">Значение процентов</param>
        /// <returns>Кол-во символов после запятой в процентах</returns>
        private static int GetPercentSignsCount(double percentValue)
        {
            // Returns the fewest decimals, from 3 to 9, at which the value rounds to non-zero. For
            // example, 0.00042 rounds to 0 at 3 decimals and to 0.0004 at 4, so 4 is returned.
            // Zero, or a value that still rounds to 0 at 9 decimals, falls back to 3.
            if (percentValue == 0)
            {
                return 3;
            }
            int i = 3;
            while (Math.Round(percentValue, i) == 0)
            {
                if (i == 9)
                {
                    return 3;
                }
                i++;
            }
            return i;
        }

        /// <summary>
        /// Получить сумму задолженности с учетом уменьшения причин
        /// </summary>
        /// <param name="debtorDebtRow">Строка дебиторской задолженности</param>
        /// <returns>Сумма с учетом списаний</returns>
        private static string GetCurrentSumm(DebtorsDataSet.DebtorsRow debtorDebtRow)
        {
            // The unpaid remainder is Balance minus the deductions total, Ceiling and Interest,
            // with null columns as 0 and the deductions read from the Source JSON. For example,
            // Balance 1000, deductions 100, Ceiling 200 and Interest 50 give "650".
            double save = 0;
            double service = 0;
            double summ = 0;
            if (!debtorDebtRow.IsCeilingNull())
                save = debtorDebtRow.Ceiling;
            if (!debtorDebtRow.IsInterestNull())
                service = debtorDebtRow.Interest;
            if (!debtorDebtRow.IsBalanceNull())
                summ = debtorDebtRow.Balance;

            double summDeductSum = 0;
            if (!debtorDebtRow.IsSourceNull())
            {
                var deductList = JsonConvert.DeserializeObject<DeductionSummary>(debtorDebtRow.Source);
                summDeductSum = deductList.TotalAmount;
            }

            // The result is the raw double's ToString, so fractions and the current culture's
            // decimal separator appear unformatted.
            return (summ - (summDeductSum + save + service)).ToString();
        }


        /// <summary>
        /// Получить перечень списанных сумм
        /// </summary>
        private static string GetDecuctList(DebtorsDataSet.DebtorsRow row)
        {
            // Returns an empty string when Source is null; otherwise each deduction becomes
            // "amount руб, notes;<br/>".
            string dl = string.Empty;
            if (row.IsSourceNull())
                return dl;

            JsonConvert.DeserializeObject<DeductionSummary>(row.Source).Deductions.ForEach(d =>
            {
                dl += d.Amount.ToString();
                dl += " руб, ";
                dl += d.Notes;
                dl += ";<br/>";
            });

            // The last ";<br/>" is replaced by ".", so deductions of 100 with note A and 50 with
            // note B give "100 руб, A;<br/>50 руб, B.". An empty Deductions list leaves the text
            // empty.
            if (!string.IsNullOrEmpty(dl))
            {
                var lastindex = dl.LastIndexOf(";<br/>");
                if (lastindex == -1)
                    return dl;

                return dl.Remove(lastindex, ";<br/>".Length).Insert(lastindex, ".");
            }

            return dl;
        }

    }
}
