/*
 * Builds a debt table (BankList) for one debtor, either from a procedure row read through the
 * database or from a PersonalPropertyContext, and both overloads follow the same path. Each debtor
 * row becomes an Invoice with formatted debt and accepted amounts, a title built from JSON stored
 * in the row's Region, Country, Currency, Tag, Category and Source columns, and structured
 * pretenzion and court records. In the joint or restricted case, personal property items of the
 * debtors-debt group that are flagged for the registry add further rows. Totals build up as rows
 * are added, and percentage shares are filled in last from the final total.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web.Script.Serialization;
using Newtonsoft.Json;
using GARTARO.Domain.DebtorDebt;
using OBVEVO.Domain.PersonalProperty;
using Accounts;
using AmaCore;
using App.Core;
using App.CreditorDemands;
using App.Data4;
using App.Data5;
using App.Formats2;
using App.Forms2;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Dialogs2;
using PersonalPropertyReports;

namespace Reports2
{
    /// <summary>
    /// Every member is static and each call builds its own list, so calls share no state.
    /// </summary>
    public class DebtReportBuilder
    {
        /// <summary>
        /// Reads every debtor row for IdentifierValue4 under the LegalPersonOrIPCaption filter,
        /// with no enabled check. Scaling depends on the debtor's joint-ownership flag in the
        /// database together with the app configuration.
        /// </summary>
        public static BankList BuildDebtReport(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            var rows = new List<BankCards.Invoice>();
            Guid debtorId = procedure.DebtorId;
            double totalDebt = 0;
            double totalAccepted = 0;
            // divider and numberFormat change together. Every amount in the report, totals
            // included, is divided by divider and then formatted with numberFormat, so changing
            // one without the other would mismatch values and their format.
            int divider = 1;
            string numberFormat = StringTable.CachedString973();
            bool isJoint = RecordHelper.IsJointOwnershipInDb(debtorId);
            // && binds tighter than ||, so scaling applies when the debtor is not joint and
            // UseAntialiasing is set, or is joint and UseHighContrast is set. For example, a joint
            // debtor with only UseAntialiasing set keeps divider 1.
            if (!isJoint && AppConfig.Current().UseAntialiasing || isJoint && AppConfig.Current().UseHighContrast)
            {
                divider = 1000;
                numberFormat = StringTable.CachedString974();
            }

            foreach (DebtorsDataSet.DebtorsRow debt in OrderDataAccess.FetchByIdFiltered(procedure.IdentifierValue4, StringTable.LegalPersonOrIPCaption()).Debtors)
            {
                double debtAmount = debt.Balance / divider;
                // The raw row and the divider are passed in because CalculateAcceptedAmount
                // divides its own sum.
                double acceptedAmount = CalculateAcceptedAmount(debt, divider);
                var row = new BankCards.Invoice();
                row.set_Number(debt.Code);
                row.set_Currency(string.Format(numberFormat, debtAmount));
                // Reference starts empty and later receives this row's percentage share, once
                // FillPercentages knows every row and the final total.
                row.set_Reference(string.Empty);
                row.set_Notes(string.Format(numberFormat, acceptedAmount));
                row.set_Title(BuildDescription(debt));
                // A null Notes column shows StringTable.NoValue() instead.
                row.set_Terms(!debt.IsNotesNull() ? debt.Notes : StringTable.NoValue());
                // Both helpers return null when their JSON column is null or empty, so Party and
                // Payment can be null.
                row.set_Party(CreateCourtInfo(debt));
                row.set_Payment(CreatePretenzionInfo(debt));
                rows.Add(row);
                // The totals add up the already divided amounts, so they share the scale of the
                // rows.
                totalDebt += debtAmount;
                totalAccepted += acceptedAmount;
            }

            // Only joint debtors get rows from personal property items, and these come after all
            // debtor rows.
            if (isJoint)
            {
                // Items are read through the ReportDataReader view for the same IdentifierValue4,
                // limited to the debtors-debt group.
                foreach (PersonalPropertyItem item in ((ReportDataReader)new PersonalPropertyService(DbConnectionManager.Connection, default(Guid))).GetItemsByGroup(procedure.IdentifierValue4, GroupIds.DebtorsDebtGroupId))
                {
                    // ItemInfo holds a JSON object read into a string-keyed dictionary. Every key
                    // looked up below must be present, because the dictionary indexer throws
                    // KeyNotFoundException for a missing key.
                    var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                    // Items not flagged SendToRegistry are skipped entirely and add nothing to the
                    // totals.
                    if (Convert.ToBoolean(info[StringTable.SendToRegistry()]))
                    {
                        double debtAmount = 0;
                        double acceptedAmount = 0;
                        if (!string.IsNullOrEmpty(info[StringTable.DebtAmount()].ToString()))
                        {
                            debtAmount = Convert.ToDouble(info[StringTable.DebtAmount()]) / divider;
                        }

                        // An accepted amount counts only for creditor information types equal to
                        // FirstCode or ThirdCode. Any other type leaves 0, even when an amount is
                        // stored. Equals on a boxed string compares by content.
                        if (info[StringTable.CreditorInformationType()].Equals(StringTable.FirstCode()) ||
                            info[StringTable.CreditorInformationType()].Equals(StringTable.ThirdCode()))
                        {
                            if (!string.IsNullOrEmpty(info[StringTable.CreditorInformationDebtAmount()].ToString()))
                            {
                                acceptedAmount = Convert.ToDouble(info[StringTable.CreditorInformationDebtAmount()]) / divider;
                            }
                        }
                        
                        // These rows carry the creditor caption and the two amounts. For one-sided
                        // transaction debts they also carry the stored basis as the title. Terms,
                        // Party and Payment stay unset, and Reference is filled later.
                        var row = new BankCards.Invoice();
                        row.set_Number(info[StringTable.CreditorCaption()].ToString());
                        row.set_Currency(string.Format(numberFormat, debtAmount));
                        row.set_Notes(string.Format(numberFormat, acceptedAmount));
                        row.set_Title(Convert.ToBoolean(info[StringTable.OneSidedTransactionDebt()]) ? info[StringTable.Basis()].ToString() : string.Empty);
                        rows.Add(row);
                        totalDebt += debtAmount;
                        totalAccepted += acceptedAmount;
                    }
                }
            }
            
            // This must run after both loops, because each row's share is divided by the final
            // totalDebt.
            FillPercentages(rows, totalDebt);
            var report = new BankList();
            report.SetRows(rows.ToArray());
            report.SetTotal(string.Format(numberFormat, totalDebt));
            report.SetAcceptedTotal(string.Format(numberFormat, totalAccepted));
            return report;
        }

        /// <summary>
        /// Builds the same table as the procedure overload. Here scaling comes from
        /// IsEligibleForTenancy, only enabled debtor rows are used, and property rows are added
        /// only when IsRestrictedOccupancy is true.
        /// </summary>
        public static BankList BuildDebtReport(PersonalPropertyContext context)
        {
            var rows = new List<BankCards.Invoice>();
            double totalDebt = 0;
            double totalAccepted = 0;
            int divider = 1;
            string numberFormat = StringTable.CachedString973();
            if (context.IsEligibleForTenancy())
            {
                divider = 1000;
                numberFormat = StringTable.CachedString974();
            }

            // Disabled debtor rows are dropped here and add nothing to the totals.
            foreach (var debt in context.Commitments().Debtors.Where(candidate => candidate.IsEnabled))
            {
                double debtAmount = debt.Balance / divider;
                double acceptedAmount = CalculateAcceptedAmount(debt, divider);
                var row = new BankCards.Invoice();
                row.set_Number(debt.Code);
                row.set_Currency(string.Format(numberFormat, debtAmount));
                row.set_Reference(string.Empty);
                row.set_Notes(string.Format(numberFormat, acceptedAmount));
                row.set_Title(BuildDescription(debt));
                row.set_Terms(!debt.IsNotesNull() ? debt.Notes : StringTable.NoValue());
                row.set_Party(CreateCourtInfo(debt));
                row.set_Payment(CreatePretenzionInfo(debt));
                rows.Add(row);
                totalDebt += debtAmount;
                totalAccepted += acceptedAmount;
            }

            if (context.IsRestrictedOccupancy())
            {
                // Items come from the context for the debtors-debt group, and their JSON is read
                // exactly as in the procedure overload.
                foreach (PersonalPropertyItem item in context.GetPersonalPropertiesForGroup(GroupIds.DebtorsDebtGroupId))
                {
                    var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                    if (Convert.ToBoolean(info[StringTable.SendToRegistry()]))
                    {
                        double debtAmount = 0;
                        double acceptedAmount = 0;
                        if (!string.IsNullOrEmpty(info[StringTable.DebtAmount()].ToString()))
                        {
                            debtAmount = Convert.ToDouble(info[StringTable.DebtAmount()]) / divider;
                        }

                        if (info[StringTable.CreditorInformationType()].Equals(StringTable.FirstCode()) ||
                            info[StringTable.CreditorInformationType()].Equals(StringTable.ThirdCode()))
                        {
                            if (!string.IsNullOrEmpty(info[StringTable.CreditorInformationDebtAmount()].ToString()))
                            {
                                acceptedAmount = Convert.ToDouble(info[StringTable.CreditorInformationDebtAmount()]) / divider;
                            }
                        }
                        
                        var row = new BankCards.Invoice();
                        row.set_Number(info[StringTable.CreditorCaption()].ToString());
                        row.set_Currency(string.Format(numberFormat, debtAmount));
                        row.set_Notes(string.Format(numberFormat, acceptedAmount));
                        row.set_Title(Convert.ToBoolean(info[StringTable.OneSidedTransactionDebt()]) ? info[StringTable.Basis()].ToString() : string.Empty);
                        rows.Add(row);
                        totalDebt += debtAmount;
                        totalAccepted += acceptedAmount;
                    }
                }
            }
            
            // As in the other overload, shares can only be computed once totalDebt is final.
            FillPercentages(rows, totalDebt);
            var report = new BankList();
            report.SetRows(rows.ToArray());
            report.SetTotal(string.Format(numberFormat, totalDebt));
            report.SetAcceptedTotal(string.Format(numberFormat, totalAccepted));
            return report;
        }

        /// <summary>
        /// Returns (Ceiling + Interest + sold sum) / divider, counting null columns as 0. The sold
        /// sum counts only when the Category sale JSON is marked sold and has a non-empty SoldSum.
        /// For example, ceiling 500, interest 20, SoldSum "80" and divider 1000 give 0.6.
        /// </summary>
        private static double CalculateAcceptedAmount(DebtorsDataSet.DebtorsRow debt, int divider)
        {
            double ceiling = 0;
            double interest = 0;
            double soldSum = 0;
            if (!debt.IsCeilingNull()) 
                ceiling = debt.Ceiling;
            
            if (!debt.IsInterestNull()) 
                interest = debt.Interest;
            
            if (!debt.IsCategoryNull())
            {
                // The same Category JSON is described in text by DescribeSale. Json.NET yields
                // null for empty input, and the null check skips that case. SoldSum is parsed with
                // the current culture.
                var sale = JsonConvert.DeserializeObject<DebtSaleData>(debt.Category);
                if (sale != null && sale.IsSold && !string.IsNullOrEmpty(sale.SoldSum))
                {
                    soldSum += Convert.ToDouble(sale.SoldSum);
                }
            }
            
            return (ceiling + interest + soldSum) / divider;
        }

        /// <summary>
        /// Builds the title by adding sections in a fixed order: pretenzion (Region), court
        /// (Country), executive documents (Currency), bankruptcy (Tag), sale (Category), deductions
        /// (Source, only when Limit is positive), then City. Each section is joined through a
        /// format string that takes the text so far and the new section, and null or empty columns
        /// are skipped.
        /// </summary>
        private static string BuildDescription(DebtorsDataSet.DebtorsRow debt)
        {
            string text = string.Empty;
            if (!debt.IsRegionNull()) 
                if (!(debt.Region == string.Empty)) 
                    text = string.Format(StringTable.DataFormat3(), text, DescribePretenzion(debt.Region));
                
            
            if (!debt.IsCountryNull()) 
                if (!(debt.Country == string.Empty)) 
                    text = string.Format(StringTable.DataFormat3(), text, DescribeCourt(debt));
                
            
            if (!debt.IsCurrencyNull()) 
                if (!(debt.Currency == string.Empty)) 
                    text = string.Format(StringTable.DataFormat3(), text, DescribeExecutiveDocuments(debt, debt.Currency));
                
            
            if (!debt.IsTagNull()) 
                if (!(debt.Tag == string.Empty)) 
                    text = string.Format(StringTable.DataFormat3(), text, DescribeBankruptcy(debt.Tag));
                
            
            if (!debt.IsCategoryNull()) 
                if (!(debt.Category == string.Empty)) 
                    text = string.Format(StringTable.DataFormat3(), text, DescribeSale(debt.Category));
                
            
            // Deductions use DataFormat23 instead of DataFormat3 and are described only when Limit
            // is above zero.
            if (!debt.IsLimitNull())
            {
                if (debt.Limit > 0)
                {
                    text = string.Format(StringTable.DataFormat23(), text, DescribeDeductions(debt));
                }
            }
            
            // City is added whenever it is not null, even when empty. A DataSpace goes before it
            // only when earlier sections produced text.
            if (!debt.IsCityNull()) 
            {
                if (!string.IsNullOrEmpty(text))
                {
                    text += StringTable.DataSpace();
                }
                
                text = string.Format(StringTable.Positions(), text, debt.City);
            }
            
            return WrapText(text);
        }

        /// <summary>
        /// Null or empty input returns an empty string. Otherwise every DataSpace becomes
        /// LocalText527 before HyphenateLongWords runs with limit 35, and is turned back afterward,
        /// so that step only ever sees the substituted text.
        /// </summary>
        private static string WrapText(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }
            
            text = text.Replace(StringTable.DataSpace(), StringTable.LocalText527());
            text = TextUtils.HyphenateLongWords(text, 35);
            text = text.Replace(StringTable.LocalText527(), StringTable.DataSpace());
            return text;
        }

        /// <summary>
        /// Parses the Region JSON with JavaScriptSerializer. It builds a status from the sent flag
        /// and date, then either the answer part (dated or undated, plus any approved sum) or the
        /// no-answer text. Non-empty status is wrapped by InBrackets, and notes follow when
        /// IsNotesShown is set.
        /// </summary>
        private static string DescribePretenzion(string json)
        {
            string text = string.Empty;
            DebtPretenzionInfoData pretenzion = (new JavaScriptSerializer()).Deserialize<DebtPretenzionInfoData>(json);
            if (pretenzion.IsSend)
            {
                text = string.Format(StringTable.PretenzionIsSent());
                // A missing or empty SendDate leaves only the sent status text, matching the
                // IsNullOrEmpty checks below.
                if (!string.IsNullOrEmpty(pretenzion.SendDate))
                {
                    text = string.Format(StringTable.DotWithSpace(), text, pretenzion.SendDate);
                }
            }

            // The answer branch wins, so once an answer is received the no-answer text is never
            // added, even if IsSend is true. The two date checks below are complementary, so
            // exactly one answer format applies.
            if (pretenzion.IsAnswerReceived)
            {
                if (!string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    text = string.Format(StringTable.PretenzionAnswerReceivedOnDate(), text, pretenzion.AnswerReceivedDate);
                }
                
                if (string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    text = string.Format(StringTable.PretenzionAnswerReceivedWithoutDate(), text);
                }
                
                if (!string.IsNullOrEmpty(pretenzion.ApprovedSumm))
                {
                    text = string.Format(StringTable.PretenzionAnswerReceivedWithApprovedSum(), text, pretenzion.ApprovedSumm);
                }
            }
            else if (pretenzion.IsSend)
            {
                text = string.Format(StringTable.PretenzionIsSentNoAnswer(), text);
            }

            // Bracketing happens before the notes are added, so the notes stay outside the
            // brackets. With no status text, the notes are joined to an empty string.
            if (!string.IsNullOrEmpty(text))
            {
                text = string.Format(StringTable.InBrackets(), text);
            }

            if (pretenzion.IsNotesShown)
            {
                if (!string.IsNullOrEmpty(pretenzion.Notes))
                {
                    text = string.Format(StringTable.DataFormat6(), text, pretenzion.Notes);
                }
            }
            
            return text;
        }
        
        /// <summary>
        /// Maps the Region JSON onto PaymentInfo. IsSend goes to IsPaid, IsAnswerReceived to
        /// IsRefunded, the send date to PaidOn, the answer date to DueOn, ApprovedSumm to Amount
        /// and Notes to Method. Returns null when Region is null or empty.
        /// </summary>
        private static BankCards.PaymentInfo CreatePretenzionInfo(DebtorsDataSet.DebtorsRow debt)
        {
            if (debt.IsRegionNull() || string.IsNullOrEmpty(debt.Region))
            {
                return null;
            }
            
            BankCards.PaymentInfo info = new BankCards.PaymentInfo();
            DebtPretenzionInfoData pretenzion = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(debt.Region);
            info.set_IsPaid(pretenzion.IsSend);
            info.set_IsRefunded(pretenzion.IsAnswerReceived);
            DateTime sendDate;
            // DateTime.TryParse uses the current culture and returns false for null or unparseable
            // text, which leaves the date null. .Date drops any time part.
            if (DateTime.TryParse(pretenzion.SendDate, out sendDate))
            {
                info.set_PaidOn(sendDate.Date);
            }
            else
            {
                info.set_PaidOn(null);
            }
            
            DateTime answerDate;
            if (DateTime.TryParse(pretenzion.AnswerReceivedDate, out answerDate))
            {
                info.set_DueOn(answerDate.Date);
            }
            else
            {
                info.set_DueOn(null);
            }
            
            double approvedSum;
            // A failed parse sets approvedSum to 0, so a missing or non-numeric ApprovedSumm gives
            // Amount 0 rather than null.
            double.TryParse(pretenzion.ApprovedSumm, out approvedSum);
            info.set_Amount(approvedSum);
            info.set_Method(pretenzion.Notes);
            return info;
        }
        
        /// <summary>
        /// Maps the Country JSON onto ShippingInfo. IsSend goes to IsDelivered,
        /// IsCourtHearingScheduled to IsSigned, SendDate to ShippedOn, CourtHearingDate to
        /// DeliveredOn, the hearing time to Carrier, CourtTitle to TrackingNumber, CaseNumber to
        /// Street and Notes to City. Returns null when Country is null or empty.
        /// </summary>
        private static BankCards.ShippingInfo CreateCourtInfo(DebtorsDataSet.DebtorsRow debt)
        {
            if (debt.IsCountryNull() || string.IsNullOrEmpty(debt.Country))
            {
                return null;
            }

            var info = new BankCards.ShippingInfo();
            var court = JsonConvert.DeserializeObject<DebtCourtData>(debt.Country);
            info.set_IsDelivered(court.IsSend);
            info.set_IsSigned(court.IsCourtHearingScheduled);
            if (DateTime.TryParse(court.SendDate, out DateTime sendDate))
            {
                info.set_ShippedOn(sendDate.Date);
            }
            else
            {
                info.set_ShippedOn(null);
            }
            
            if (DateTime.TryParse(court.CourtHearingDate, out DateTime hearingDate))
            {
                info.set_DeliveredOn(hearingDate.Date);
            }
            else
            {
                info.set_DeliveredOn(null);
            }
            
            // Hours come from truncated TotalHours, so a span longer than a day keeps its days
            // inside the hour count. For example, "1.02:30:00" gives 26, 30 and 0.
            if (TimeSpan.TryParse(court.CourtHearingTime, out TimeSpan hearingTime))
            {
                info.set_Carrier(string.Format(StringTable.CachedString789(), Math.Truncate(hearingTime.TotalHours), hearingTime.Minutes, hearingTime.Seconds));
            }
            else
            {
                info.set_Carrier(null);
            }
            
            info.set_TrackingNumber(court.CourtTitle);
            info.set_Street(court.CaseNumber);
            info.set_City(court.Notes);
            return info;
        }

        /// <summary>
        /// Builds court text in two parts, joined by Comma only when text already exists. The sent
        /// part holds the title and the send date. The scheduled part holds the case number,
        /// hearing date and hearing time.
        /// </summary>
        private static string DescribeCourt(DebtorsDataSet.DebtorsRow debt)
        {
            string text = string.Empty;
            if (debt.IsCountryNull() || string.IsNullOrEmpty(debt.Country))
            {
                return text;
            }
            
            var court = JsonConvert.DeserializeObject<DebtCourtData>(debt.Country);
            if (court.IsSend)
            {
                text = StringTable.CourtIsSent();
                if (!string.IsNullOrEmpty(court.CourtTitle))
                {
                    text = text + StringTable.Separator() + court.CourtTitle;
                }
                
                if (!string.IsNullOrEmpty(court.SendDate))
                {
                    text = text + StringTable.Comma() + court.SendDate + StringTable.DataDot();
                }
                else
                {
                    text += StringTable.Dot();
                }
            }
            
            if (court.IsCourtHearingScheduled)
            {
                if (!string.IsNullOrEmpty(court.CaseNumber))
                {
                    if (!string.IsNullOrEmpty(text))
                    {
                        text += StringTable.Comma();
                    }
                    
                    text = text + StringTable.IsScheduled() + court.CaseNumber + StringTable.EnforcementProceedings();
                }
                
                if (!string.IsNullOrEmpty(court.CourtHearingDate))
                {
                    if (!string.IsNullOrEmpty(text))
                    {
                        text += StringTable.Comma();
                    }
                    
                    // With no case number, EnforcementProceedingsEndReasonComma goes before the
                    // hearing date. The time branch adds it only when neither a case number nor a
                    // date came first, so it appears at most once.
                    if (string.IsNullOrEmpty(court.CaseNumber))
                    {
                        text += StringTable.EnforcementProceedingsEndReasonComma();
                    }
                    
                    text = text + StringTable.HearingScheduled() + court.CourtHearingDate + StringTable.DataDot();
                }
                
                if (!string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    if (!string.IsNullOrEmpty(text))
                    {
                        text += StringTable.Comma();
                    }
                    
                    if (string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate))
                    {
                        text += StringTable.EnforcementProceedingsEndReasonComma();
                    }
                    
                    text = text + StringTable.Separator() + court.CourtHearingTime;
                }
                
                // Read this as (A && B) || C. The closing Dot is added when a case number has no
                // date, since the date branch ends with its own DataDot, or whenever a time was
                // written. For example, a case number and a date with no time get no extra Dot.
                if (!string.IsNullOrEmpty(court.CaseNumber) && string.IsNullOrEmpty(court.CourtHearingDate) || !string.IsNullOrEmpty(court.CourtHearingTime))
                {
                    text += StringTable.Dot();
                }
            }
            
            // Notes are joined through DataFormat6 even when no court text was built.
            if (court.IsNotesShown && !string.IsNullOrEmpty(court.Notes))
            {
                text = string.Format(StringTable.DataFormat6(), text, court.Notes);
            }
            
            return text;
        }

        /// <summary>
        /// Builds three parts, separated by DataSpace: the received writ (bracketed, with series,
        /// number, date and sum), initiated proceedings, and completed proceedings with the
        /// received sum. Notes go last when shown.
        /// </summary>
        private static string DescribeExecutiveDocuments(DebtorsDataSet.DebtorsRow debt, string json)
        {
            string text = string.Empty;
            DebtExecutiveDocumentsData documents = (new JavaScriptSerializer()).Deserialize<DebtExecutiveDocumentsData>(json);
            if (documents.IsExecutiveListReceived)
            {
                text = string.Format(StringTable.ExecutiveListReceived());
                if (!string.IsNullOrEmpty(documents.DocSeries))
                {
                    text = string.Format(StringTable.DataFormat2(), text, documents.DocSeries);
                }
                
                if (!string.IsNullOrEmpty(documents.DocNumber))
                {
                    text = string.Format(StringTable.DataFormat2(), text, documents.DocNumber);
                }
                
                if (!string.IsNullOrEmpty(documents.DocDate))
                {
                    text = string.Format(StringTable.DataFormat9(), text, documents.DocDate);
                }

                if (!string.IsNullOrEmpty(documents.ExecutiveListSum))
                {
                    // Every StringTable.Comma() is replaced with NoValue before the int parse. A
                    // failed parse gives 0 for choosing the plural form, while the sum is still
                    // shown as stored.
                    int.TryParse(documents.ExecutiveListSum.Replace(StringTable.Comma(), StringTable.NoValue()), out int listSum);
                    text = string.Format(StringTable.DataFormat4(), text, documents.ExecutiveListSum, PluralForm.SeptenaryForms().Pluralize(listSum));
                }
                
                text = string.Format(StringTable.InBrackets(), text);
            }
            
            if (documents.IsEnforcementProceedingsInitiated)
            {
                if (!string.IsNullOrEmpty(text))
                {
                    text += StringTable.DataSpace();
                }

                // When a date is set, it comes before the initiated text and is preceded by Comma.
                if (!string.IsNullOrEmpty(documents.DateOfInitiationOfEnforcementProceedings))
                {
                    text = text + StringTable.Comma() + documents.DateOfInitiationOfEnforcementProceedings + StringTable.DataDot();
                }
                
                text += StringTable.EnforcementProceedingsInitiated();
                if (!string.IsNullOrEmpty(documents.NumberOfEnforcementProceedings))
                {
                    text = text + StringTable.NumberPrefix() + documents.NumberOfEnforcementProceedings;
                }
                
                text += StringTable.Dot();
            }

            if (documents.IsEnforcementProceedingsCompleted)
            {
                if (!string.IsNullOrEmpty(text))
                {
                    text += StringTable.DataSpace();
                }
                
                text += StringTable.EnforcementProceedingsCompleted();
                if (!string.IsNullOrEmpty(documents.DateOfCompletionOfTheEnforcementProceedings))
                {
                    text = text + StringTable.Comma() + documents.DateOfCompletionOfTheEnforcementProceedings + StringTable.DataDot();
                }
                
                text += StringTable.EnforcementProceedingsEndReason();
                if (!string.IsNullOrEmpty(documents.EndReason))
                {
                    text = text + StringTable.Comma() + documents.EndReason;
                }
                else
                {
                    text += StringTable.EndReasonNotSpecified();
                }

                // The received sum is a double written as text. A fractional value fails
                // int.TryParse, so the plural form is chosen for 0 while the text still shows the
                // full value.
                string receivedSum = GetDebitorReceivedSum(debt);
                int.TryParse(receivedSum, out int receivedAmount);
                text += string.Format(StringTable.ReceivedSumFormat(), receivedSum, PluralForm.SeptenaryForms().Pluralize(receivedAmount));
            }

            if (documents.IsNotesShown)
            {
                if (!string.IsNullOrEmpty(documents.Notes))
                {
                    text = string.Format(StringTable.DataFormat6(), text, documents.Notes);
                }
            }
            
            return text;
        }
        
        /// <summary>
        /// Maps BankruptStatus codes FirstCode through FourthCode to one caption each, and any
        /// other value leaves the text empty. When the registry flag is set, the send date is added
        /// if present, and the text is wrapped by PretenzionDirectedToRegistry with or without a
        /// date. Notes follow when shown.
        /// </summary>
        private static string DescribeBankruptcy(string json)
        {
            string text = string.Empty;
            DebitorBankruptcyData bankruptcy = (new JavaScriptSerializer()).Deserialize<DebitorBankruptcyData>(json);
            string status = bankruptcy.BankruptStatus;
            if (status == StringTable.FirstCode())
            {
                text = string.Format(StringTable.IsInResearchStatus());
            }
            else if (status == StringTable.SecondCode())
            {
                text = string.Format(StringTable.IsDone());
            }
            else if (status == StringTable.ThirdCode())
            {
                text = string.Format(StringTable.SelectedFromFZCaption());
            }
            else if (status == StringTable.FourthCode())
            {
                text = string.Format(StringTable.SelectedFromRealizationCaption());
            }
            
            if (bankruptcy.IsIncludeInRegistrySend)
            {
                if (!string.IsNullOrEmpty(bankruptcy.IncludeInRegistrySendDate))
                {
                    text = string.Format(StringTable.DotWithSpace(), text, bankruptcy.IncludeInRegistrySendDate);
                }

                text = string.Format(StringTable.PretenzionDirectedToRegistry(), text);
            }
            
            if (bankruptcy.IsNotesShown)
            {
                if (!string.IsNullOrEmpty(bankruptcy.Notes))
                {
                    text = string.Format(StringTable.DataFormat6(), text, bankruptcy.Notes);
                }
            }
            
            return text;
        }
        
        /// <summary>
        /// Describes the Category sale JSON. For a sold debt it adds the document number, date and
        /// sum when present and brackets the result. Notes follow outside the brackets when shown.
        /// </summary>
        private static string DescribeSale(string json)
        {
            string text = string.Empty;
            DebtSaleData sale = (new JavaScriptSerializer()).Deserialize<DebtSaleData>(json);
            if (sale.IsSold)
            {
                text = string.Format(StringTable.DebtIsSold());
                if (!string.IsNullOrEmpty(sale.SoldDocNum))
                {
                    text = string.Format(StringTable.PretenzionSoldDocNum(), text, sale.SoldDocNum);
                }
                
                if (!string.IsNullOrEmpty(sale.SoldDate))
                {
                    text = string.Format(StringTable.DataFormat9(), text, sale.SoldDate);
                }
                
                if (!string.IsNullOrEmpty(sale.SoldSum))
                {
                    text = string.Format(StringTable.PretenzionSoldSum(), text, sale.SoldSum);
                }

                text = string.Format(StringTable.InBrackets(), text);
            }
            
            if (sale.IsNotesShown)
            {
                if (!string.IsNullOrEmpty(sale.Notes))
                {
                    text = string.Format(StringTable.DataFormat6(), text, sale.Notes);
                }
            }
            
            return text;
        }

        /// <summary>
        /// Works in two passes. The first finds the most decimal places any row's share needs, with
        /// a minimum of 3. The second writes every share rounded to that one count, so all rows use
        /// the same precision. Amounts are parsed back from the formatted Currency text with the
        /// current culture. Adding double.Epsilon makes a zero total give 0 for zero rows instead
        /// of NaN.
        /// </summary>
        private static void FillPercentages(List<BankCards.Invoice> rows, double total)
        {
            int decimals = 3;
            foreach (var row in rows)
            {
                // For example, rows of 1000 and 0.004 with a total of 1000.004 give a small share
                // of about 0.0004. That rounds to 0 at 3 places but not at 4, so every row is
                // rounded to 4.
                int rowDecimals = GetDecimalPlaces(Convert.ToDouble(row.get_Currency()) / (total + double.Epsilon) * 100);
                if (rowDecimals > decimals)
                {
                    decimals = rowDecimals;
                }
            }
            
            foreach (var row in rows)
            {
                double percent = Convert.ToDouble(row.get_Currency()) / (total + double.Epsilon) * 100;
                row.set_Reference(string.Format(StringTable.PercentWithPercentSign(), Math.Round(percent, decimals)));
            }
        }

        /// <summary>
        /// Returns the smallest count from 3 to 9 at which the value does not round to zero. Zero,
        /// and values still zero at 9 places, return 3. For example, 0.0004 gives 4 and 1e-11 gives
        /// 3.
        /// </summary>
        private static int GetDecimalPlaces(double value)
        {
            if (value == 0)
            {
                return 3;
            }

            int decimals = 3;
            while (Math.Round(value, decimals) == 0)
            {
                if (decimals == 9)
                {
                    return 3;
                }

                decimals += 1;
            }

            return decimals;
        }

        /// <summary>
        /// Reads the Source deduction JSON and takes its TotalAmount as the deducted sum, counting
        /// a null column as 0. The result is formatted with double.ToString in the current culture.
        /// </summary>
        private static string GetDebitorReceivedSum(DebtorsDataSet.DebtorsRow debt)
        {
            double ceiling = 0;
            double interest = 0;
            double balance = 0;
            if (!debt.IsCeilingNull()) 
                ceiling = debt.Ceiling;
            
            if (!debt.IsInterestNull()) 
                interest = debt.Interest;
            
            if (!debt.IsBalanceNull()) 
                balance = debt.Balance;

            double deducted = 0;
            if (!debt.IsSourceNull()) 
                deducted = JsonConvert.DeserializeObject<DeductionSummary>(debt.Source).TotalAmount;
            
            // Computed as balance − deducted − ceiling − interest, with null columns as 0. For
            // example, balance 1000, deducted 300, ceiling 100 and interest 50 give 550.
            return (balance - (deducted + ceiling + interest)).ToString();
        }

        /// <summary>
        /// Writes each deduction as Amount, DataSemicolon, Notes and ForExecution, then replaces
        /// the last ForExecution with Dot, so the earlier ones stay as separators between entries.
        /// Returns empty when Source is null or the list is empty.
        /// </summary>
        private static string DescribeDeductions(DebtorsDataSet.DebtorsRow debt)
        {
            string text = string.Empty;
            if (debt.IsSourceNull()) 
                return text;
            
            JsonConvert.DeserializeObject<DeductionSummary>(debt.Source).Deductions.ForEach(item =>
            {
                text += item.Amount.ToString();
                text += StringTable.DataSemicolon();
                text += item.Notes;
                text += StringTable.ForExecution();
            });
            if (!string.IsNullOrEmpty(text))
            {
                var index = text.LastIndexOf(StringTable.ForExecution());
                if (index == -1)
                {
                    return text;
                }
                
                return text.Remove(index, StringTable.ForExecution().Length).Insert(index, StringTable.Dot());
            }
            
            return text;
        }
    }
}
