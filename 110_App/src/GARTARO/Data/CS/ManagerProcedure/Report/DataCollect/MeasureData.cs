/*
 * Builds the measures list for a procedure report from two sources: measures stored as JSON in the
 * procedure row's TextValue18, and outgoing mail rows that fall in a date window, each of which
 * becomes an "Иные меры" entry. Collect reads both sources. For every outgoing row it calls
 * GetMeasureResult, which assembles a result text from the incoming mail linked to that row. The
 * optional report date drops later stored measures and ends the mail window; without it, the
 * current time ends the window.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using PersonalPropertyReports;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Debtor.DebtorData;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class  MeasureData
    {
        /// <summary>
        /// Stored measures come first in the returned array, in their JSON order, followed by one
        /// entry per outgoing mail row in the order the repository returns them.
        /// </summary>
        public static Мера[] Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            List<Мера> measureList = new List<Мера>();
            // A null or empty string yields null here, so a procedure with no
            // stored measures skips this loop instead of failing.
            List<МераМодель> measureListConvert = string.IsNullOrEmpty(manProcRow.TextValue18) ? null : new JavaScriptSerializer().Deserialize<List<МераМодель>>(manProcRow.TextValue18);
            if (measureListConvert != null)
            {
                foreach (var convertedItem in measureListConvert)
                {
                    // A stored measure is dropped only when it is dated after the report date and
                    // still has no result. One that has a result, or that lacks either date, is
                    // kept: a measure dated a day past the report date with an empty Результат is
                    // skipped, while the same measure with a filled Результат appears.
                    if (convertedItem.ДатаПринятойМеры.HasValue && dateReport.HasValue)
                    {
                        if (convertedItem.ДатаПринятойМеры.Value > dateReport.Value && string.IsNullOrEmpty(convertedItem.Результат))
                        {
                            continue;
                        }
                    }
                    var measure = new Мера()
                    {
                        Дата_принятой_меры = convertedItem.ДатаПринятойМеры,
                        Вид_меры = convertedItem.ВидМеры,
                        Принятая_мера = convertedItem.ПринятаяМера,
                        Результат = convertedItem.Результат,
                    };
                    measureList.Add(measure);
                }
            }

            //Добавить меры из исходящей корреспонденции
            DateTime measuresStartDate;
            // The start date chosen here and the end date below bound the LoadByDateRangeFlagged
            // query, which also receives IdentifierValue4 and the flag true.
            if (manProcRow.IsColumn36Null())
            {
                measuresStartDate = manProcRow.DateValue1;
            }
            else
            {
                measuresStartDate = manProcRow.DateValue13;
            }

            // The same end date is passed to GetMeasureResult later, so it also limits which
            // replies are counted.
            DateTime measuresEndDate = DateTime.Now;
            if (dateReport.HasValue)
            {
                measuresEndDate = dateReport.Value;
            }

            var mailOutList = RecordRepository3.LoadByDateRangeFlagged(manProcRow.IdentifierValue4, measuresStartDate, measuresEndDate, true).MailOutTable.ToList();

            if (mailOutList.Count > 0)
            {
                // Debtor details and incoming documents are fetched only when there is outgoing
                // mail, once for the whole loop, and every GetMeasureResult call shares them.
                OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo debtorInfo = DebtorRepository.GetDebtorFullInfo(manProcRow.B);
                var mailInList = DocumentRepository.GetDocumentsByStatus(manProcRow.IdentifierValue4, true).A.ToList();

                foreach (var mailOutRow in mailOutList)
                {
                    var measure = new Мера();
                    if (mailOutRow.IsCreatedOnNull())
                    {
                        measure.Дата_принятой_меры = null;
                    }
                    else
                    {
                        measure.Дата_принятой_меры = mailOutRow.CreatedOn;
                    }
                    // Each mail-based measure gets this fixed kind. Its text is ErrorText when
                    // that has non-whitespace content, otherwise Sender.
                    measure.Вид_меры = "Иные меры";
                    if (string.IsNullOrWhiteSpace(mailOutRow.ErrorText))
                    {
                        measure.Принятая_мера = mailOutRow.Sender;
                    }
                    else
                    {
                        measure.Принятая_мера = mailOutRow.ErrorText;
                    }

                    measure.Результат = GetMeasureResult(mailOutRow, mailInList, debtorInfo, measuresEndDate);
                    measureList.Add(measure);
                }
            }

            return measureList.ToArray();
        }

        private static string GetMeasureResult(MailOutDataSet.MailOutRow mailOutRow, List<IncomingMailDataSet.IncomingMailRow> listMailIn, DebtorFullInfo debtorInfo, DateTime dateReport)
        {
            StringBuilder resultStr = new StringBuilder();
            var convertedMailIn = listMailIn.Where(x => !x.W() && x.f == mailOutRow.Id && (x.R() || (!x.R() && x.D <= dateReport))).ToList();
            string elementStr = string.Empty;
            foreach (var mailInRow in convertedMailIn)
            {
                if (mailInRow.I)
                {
                    // The name put into the reply text depends on Category: the debtor's genitive
                    // full name for DebtorCourt, the short name plus the genitive director first
                    // name for CompanyDebtor, and the declined b for a null or any other category.
                    if (mailOutRow.IsCategoryNull())
                    {
                        elementStr = TextUtils.DeclinePhrase(mailInRow.b, Padezh.Genitive);
                    }
                    else if (mailOutRow.Category == ((int)EnumDataProcessing.AdditionalForObtaining.DebtorCourt).ToString())
                    {
                        elementStr = debtorInfo.FullNameGenetive;
                    }
                    else if (mailOutRow.Category == ((int)EnumDataProcessing.AdditionalForObtaining.CompanyDebtor).ToString())
                    {
                        elementStr = debtorInfo.ShortName;
                        string directorFirstName = debtorInfo.DirectorFirstName;
                        if (!string.IsNullOrEmpty(directorFirstName))
                        {
                            elementStr = elementStr + ", " + TitleDeclensionFormatter.A(directorFirstName, Padezh.Genitive, false);
                        }

                    }
                    else
                    {
                        elementStr = TextUtils.DeclinePhrase(mailInRow.b, Padezh.Genitive);
                    }


                    // When R() holds, the fixed "Получен ответ от" phrase is used if aC() is true
                    // or i is empty; otherwise the trimmed i alone is the text, with no date.
                    if (mailInRow.R())
                    {
                        if (mailInRow.aC() || string.IsNullOrEmpty(mailInRow.i))
                        {
                            resultStr.AppendFormat("Получен ответ от {0}", elementStr);
                        }
                        else
                        {
                            resultStr.Append(mailInRow.i.Trim());
                        }
                    }
                    else
                    {
                        // When R() is false, the text always starts with D's short date, followed
                        // either by the reply phrase (aC() true) or by i.
                        if (mailInRow.aC())
                        {
                            resultStr.AppendFormat("{0} получен ответ от {1}", mailInRow.D.ToShortDateString(), elementStr);
                        }
                        else
                        {

                            var dateTest = string.Empty;
                            // A leading dd.mm.yyyy stamp is cut from i so that the date is not
                            // shown twice. A text that opens with such a stamp and then a note
                            // comes out as D's date followed by the note alone. A text of one
                            // character skips the regex.
                            if (mailInRow.i.Length > 1)
                            {
                                //ищем первое вхождение даты в строке так как есть дублирующая дата
                                Regex dataRegex = new Regex(@"^\d\d\.\d\d\.\d\d\d\d");

                                string dataStr = mailInRow.i;

                                if (dataRegex.Match(mailInRow.i).Success)
                                {

                                    dataStr = dataRegex.Replace(dataStr, "").Trim();

                                }

                                dateTest = dataStr;

                            }
                            else
                            {
                                dateTest = mailInRow.i;
                            }

                            resultStr.AppendFormat("{0} {1}", mailInRow.D.ToShortDateString(), dateTest.Trim());
                        }

                    }
                }
            }
            return resultStr.ToString();
        }
    }
}
