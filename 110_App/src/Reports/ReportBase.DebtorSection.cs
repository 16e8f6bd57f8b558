/*
 * Builds the text and XML pieces of a debtor report section from stored debtor and creditor data.
 * BuildDebtorSummary is the main path: it reads several nullable columns of a debtor row, hands
 * five of them to Build...Text methods that deserialize JSON with JavaScriptSerializer and render
 * it, turns the Source column into a deduction list, and joins the non-blank pieces with one
 * separator before normalizing the markup. All literal wording and markup come from StringTable,
 * so layout changes belong there. The other helpers format dates, declined full names, case
 * templates keyed by debt-type GUID, an XML list of creditor rows and a total amount, reading
 * report data through members of the partial class.
 */
using System;
using System.Collections;
using System.Linq;
using System.Web.Script.Serialization;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reports {
    public abstract partial class ReportBase {
        /// <summary>
        /// Sections are added in a fixed order: claim, court, enforcement documents, bankruptcy,
        /// sale, deductions, then city. A section is added only when its column is non-null and
        /// non-empty and its rendered text is not blank, so a row with every column empty returns
        /// NormalizeMarkup of an empty string.
        /// </summary>
        public string BuildDebtorSummary(global::CreditorRegistry.DebtorsDataSet.DebtorsRow data, bool generateAdditionalDataBlocks)
        {
            var sd = string.Empty;

            // Region carries the claim payload; the JSON in it must deserialize as the type
            // BuildClaimText expects, or Deserialize throws and the whole summary fails.
            if (!data.IsRegionNull() && data.Region != string.Empty)
            {
                var s = this.BuildClaimText(data.Region);
                if (!string.IsNullOrWhiteSpace(s))
                {
                    // The separator goes in only when earlier text exists, so the result never
                    // begins with a separator and blank sections leave no doubled separators.
                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += s;
                }
            }

            // Country carries the court payload rendered by BuildCourtText.
            if (!data.IsCountryNull() && data.Country != string.Empty)
            {
                var s = this.BuildCourtText(data.Country);
                if (!string.IsNullOrWhiteSpace(s))
                {
                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += s;
                }
            }

            // Currency carries the enforcement-documents payload; the whole row is passed too
            // because BuildExecutiveDocsText computes a net amount from it.
            if (!data.IsCurrencyNull() && data.Currency != string.Empty)
            {
                var s = this.BuildExecutiveDocsText(data.Currency, data);
                if (!string.IsNullOrWhiteSpace(s))
                {
                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += s;
                }
            }

            // Tag carries the bankruptcy payload rendered by BuildBankruptcyText.
            if (!data.IsTagNull() && data.Tag != string.Empty)
            {
                var s = this.BuildBankruptcyText(data.Tag);
                if (!string.IsNullOrWhiteSpace(s))
                {
                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += s;
                }
            }

            // Category carries the sale payload rendered by BuildSaleText.
            if (!data.IsCategoryNull() && data.Category != string.Empty)
            {
                var s = this.BuildSaleText(data.Category);
                if (!string.IsNullOrWhiteSpace(s))
                {
                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += s;
                }
            }

            // Unlike the sections above, Source is not deserialized here; GetDebtDeduct builds the
            // deduction model, and the heading text is written only when its list has items.
            if (!data.IsSourceNull() && !string.IsNullOrEmpty(data.Source))
            {
                var deductModel = OBVEVO.Domain.DebtorDebt.DebtDeductModel.GetDebtDeduct(data.Source);
                if (deductModel.DeductList.Any())
                {

                    if (!string.IsNullOrWhiteSpace(sd))
                    {
                        sd += StringTable.Vj();
                    }

                    sd += StringTable.btW();

                    // index is 1-based so it equals Count on the last item; with three deductions,
                    // items 1 and 2 end with bhn and item 3 ends with BJ.
                    int index = 1;
                    foreach (var item in deductModel.DeductList)
                    {

                        // Each deduction's Amount and a fixed StringTable piece are filled into
                        // the bnR template; the notes follow only when present.
                        sd += string.Format(StringTable.bnR(), item.Amount, StringTable.btw());
                        if (!string.IsNullOrEmpty(item.Notes))
                        {
                            sd += string.Format(StringTable.RX(), item.Notes);
                        }

                        if (index == deductModel.DeductList.Count)
                        {
                            sd += StringTable.BJ();
                        }

                        else
                        {
                            sd += StringTable.bhn();
                        }


                        index++;
                    }

                }
            }

            // City is appended as stored, without deserializing; a whitespace-only value is
            // skipped like a null one.
            if (!data.IsCityNull() && !string.IsNullOrWhiteSpace(data.City))
            {
                if (!string.IsNullOrWhiteSpace(sd))
                {
                    sd += StringTable.Vj();
                }

                sd += data.City;
            }

            // Markup normalization runs once over the joined text rather than per section.
            return this.NormalizeMarkup(sd);
        }

        /// <summary>
        /// Renders the claim payload in two parts, the sending state and the answer state. When an
        /// answer was received, exactly one of the two date branches fires because their conditions
        /// are complementary; when it was not, the bty text is always added. For example, IsSend
        /// false and IsAnswerReceived false yield just bty, with no leading d.
        /// </summary>
        public string BuildClaimText(string data)
        {
            var sd = string.Empty;

            var js = new JavaScriptSerializer();
            var pretenzion = js.Deserialize<GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData>(data);
            if (pretenzion.IsSend)
            {
                sd += StringTable.bHz();
                // SendDate is compared with Equals, so it must be non-null when IsSend is true; an
                // empty date closes the text with BJ instead of a dated suffix.
                if (!pretenzion.SendDate.Equals(String.Empty))
                {
                    sd += StringTable.d() + pretenzion.SendDate + StringTable.Ti();
                }
                else
                {
                    sd += StringTable.BJ();
                }
            }

            if (pretenzion.IsAnswerReceived)
            {
                if (!String.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    sd += StringTable.d() + pretenzion.AnswerReceivedDate + StringTable.btX();
                }

                if (string.IsNullOrEmpty(pretenzion.AnswerReceivedDate))
                {
                    sd += StringTable.btx();
                }

                // The approved sum is written only for a received answer, wrapped between btY and
                // bTC.
                if (!string.IsNullOrEmpty(pretenzion.ApprovedSumm))
                {
                    sd += StringTable.btY() + pretenzion.ApprovedSumm + StringTable.bTC();
                }
            }

            else
            {
                // The d piece goes before bty only when the sending part already wrote text.
                if (!String.IsNullOrEmpty(sd))
                {
                    sd += StringTable.d();
                }
                sd += StringTable.bty();
            }

            return sd;
        }

        /// <summary>
        /// Renders the court payload: an optional sending part with court title and date, then,
        /// when a hearing is scheduled, up to three optional pieces (case number, hearing date,
        /// hearing time). Each piece is preceded by d when text already exists, and btz is placed
        /// before the first present piece unless that piece is the case number. Returns an empty
        /// string when neither flag is set.
        /// </summary>
        public string BuildCourtText(string data)
        {
            var sd = string.Empty;

            var js = new JavaScriptSerializer();
            var court = js.Deserialize<GARTARO.Domain.DebtorDebt.DebtCourtData>(data);
            if (court.IsSend)
            {
                sd += StringTable.bhD();
                if (!string.IsNullOrEmpty(court.CourtTitle))
                {
                    sd += StringTable.aDY() + court.CourtTitle;
                }
                if (!string.IsNullOrEmpty(court.SendDate))
                {
                    sd += StringTable.d() + court.SendDate + StringTable.Ti();
                }
                else
                {
                    sd += StringTable.BJ();
                }
            }

            if (court.IsCourtHearingScheduled)
            {
                // Each piece is built up front, or left null when its field is empty, so the later
                // null checks can tell which pieces came before it.
                var sd1 = (!string.IsNullOrEmpty(court.CaseNumber)) ? StringTable.bhd() + court.CaseNumber + StringTable.bhE() : null;

                var sd2 = (!string.IsNullOrEmpty(court.CourtHearingDate))
                    ? StringTable.btZ() + court.CourtHearingDate + StringTable.Ti()
                    : null;

                var sd3 = (!string.IsNullOrEmpty(court.CourtHearingTime))
                    ? StringTable.adC() + court.CourtHearingTime.TrimEnd()
                    : null;

                if (sd1 != null)
                {
                    if (!string.IsNullOrEmpty(sd))
                    {
                        sd += StringTable.d();
                    }

                    sd += sd1;
                }

                if (sd2 != null)
                {
                    if (!string.IsNullOrEmpty(sd))
                    {
                        sd += StringTable.d();
                    }

                    // Information.IsNothing on a string is the same as a null check here; btz
                    // introduces the date only when no case number came before it.
                    if (Information.IsNothing(sd1))
                    {
                        sd += StringTable.btz();
                    }

                    sd += sd2;
                }

                if (sd3 != null)
                {
                    if (!string.IsNullOrEmpty(sd))
                    {
                        sd += StringTable.d();
                    }

                    // btz precedes the time only when both the case number and date are missing,
                    // so it appears at most once.
                    if (Information.IsNothing(sd1) && Information.IsNothing(sd2))
                    {
                        sd += StringTable.btz();
                    }

                    sd += sd3;
                }

                // The closing BJ is added when a case number stands without a date, or when a time
                // is present; a date alone already ends with Ti. Example: case number and date
                // without time get no BJ, while time alone gets btz, the time, then BJ.
                if ((sd1 != null && sd2 == null) || sd3 != null)
                {
                    sd += StringTable.BJ();
                }
            }

            return sd;
        }

        /// <summary>
        /// Renders up to three enforcement blocks (executive list received, proceedings initiated,
        /// proceedings completed), separating later blocks with Vj when text exists. The collected
        /// text and a net amount are then put into the bUB template, which is applied even when no
        /// block was written, so the result is whatever bUB yields rather than an empty string.
        /// </summary>
        public string BuildExecutiveDocsText(string data, global::CreditorRegistry.DebtorsDataSet.DebtorsRow Task)
        {
            string sd = string.Empty;

            var js = new JavaScriptSerializer();
            var exeDoc = js.Deserialize<GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData>(data);

            if (exeDoc.IsExecutiveListReceived)
            {
                sd += StringTable.bhf();
                if (!string.IsNullOrEmpty(exeDoc.DocSeries))
                {
                    sd += StringTable.d() + exeDoc.DocSeries;
                }

                if (!string.IsNullOrEmpty(exeDoc.DocNumber))
                {
                    sd += StringTable.d() + exeDoc.DocNumber;
                }

                if (!string.IsNullOrEmpty(exeDoc.DocDate))
                {
                    sd += StringTable.Vi() + exeDoc.DocDate + StringTable.Ti();
                }

                if (!string.IsNullOrEmpty(exeDoc.ExecutiveListSum))
                {
                    sd += StringTable.bUA() + exeDoc.ExecutiveListSum + StringTable.bUa();
                }

                // The executive-list block is always closed with BJ, after whichever of series,
                // number, date and sum were present.
                sd += StringTable.BJ();
            }

            if (exeDoc.IsEnforcementProceedingsInitiated)
            {
                if (!string.IsNullOrEmpty(sd))
                {
                    sd += StringTable.Vj();
                }

                // In this block the initiation date is written before the bhg text, and the
                // proceedings number follows it.
                if (!string.IsNullOrEmpty(exeDoc.DateOfInitiationOfEnforcementProceedings))
                {
                    sd += StringTable.d() + exeDoc.DateOfInitiationOfEnforcementProceedings + StringTable.Ti();
                }

                sd += StringTable.bhg();
                if (!string.IsNullOrEmpty(exeDoc.NumberOfEnforcementProceedings))
                {
                    sd += StringTable.BnU() + exeDoc.NumberOfEnforcementProceedings;
                }

                sd += StringTable.BJ();
            }

            if (exeDoc.IsEnforcementProceedingsCompleted)
            {
                if (!string.IsNullOrEmpty(sd))
                {
                    sd += StringTable.Vj();
                }

                sd += StringTable.bhH();
                if (!string.IsNullOrEmpty(exeDoc.DateOfCompletionOfTheEnforcementProceedings))
                {
                    sd += StringTable.d() + exeDoc.DateOfCompletionOfTheEnforcementProceedings + StringTable.Ti();
                }

                sd += StringTable.bhh();
                // A missing end reason is replaced by the fixed bhI text, so the completion block
                // always ends with some reason text.
                if (!string.IsNullOrEmpty(exeDoc.EndReason))
                {
                    sd += StringTable.d() + exeDoc.EndReason;
                }

                else
                {
                    sd += StringTable.bhI();
                }
            }

            // The amount comes from the whole debtor row through ComputeNetAmount, not from the
            // JSON payload.
            double x = global::DataAccess.OrderDataAccess.ComputeNetAmount(Task);
            
            sd = string.Format(StringTable.bUB(), sd, x);
            return sd;
        }

        /// <summary>
        /// Renders the bankruptcy payload: a status text, then the optional registry-inclusion
        /// text. Returns an empty string when the status matches none of the four values and
        /// inclusion was not requested.
        /// </summary>
        public string BuildBankruptcyText(string data)
        {
            var sd = string.Empty;


            var js = new JavaScriptSerializer();
            var t = js.Deserialize<GARTARO.Domain.DebtorDebt.DebitorBankruptcyData>(data);

            var status = t.BankruptStatus;
            // Status is a string compared in binary mode with "1" to "4"; any other value,
            // including null, which CompareString treats as empty, adds no status text.
            if (Operators.CompareString(status, Conversions.ToString(1), false) == 0)
            {
                sd += StringTable.bhJ();
            }

            else if (Operators.CompareString(status, Conversions.ToString(2), false) == 0)
            {
                sd += StringTable.bhj();
            }

            else if (Operators.CompareString(status, Conversions.ToString(3), false) == 0)
            {
                sd += StringTable.bhK();
            }

            else if (Operators.CompareString(status, Conversions.ToString(4), false) == 0)
            {
                sd += StringTable.bhk();
            }

            // The inclusion date is optional, but bUb is always added once inclusion was
            // requested.
            if (t.IsIncludeInRegistrySend)
            {
                if (!string.IsNullOrEmpty(t.IncludeInRegistrySendDate))
                {
                    sd += StringTable.d() + t.IncludeInRegistrySendDate + StringTable.Ti();
                }

                sd += StringTable.bUb();
            }

            return sd;
        }

        /// <summary>
        /// Renders the sale payload only when IsSold is true; otherwise it returns an empty string,
        /// which BuildDebtorSummary then skips.
        /// </summary>
        public string BuildSaleText(string data)
        {
            var sd = string.Empty;

            var js = new JavaScriptSerializer();
            var t = js.Deserialize<GARTARO.Domain.DebtorDebt.DebtSaleData>(data);

            if (t.IsSold)
            {
                sd += StringTable.bhl();
                if (!string.IsNullOrEmpty(t.SoldDocNum))
                {
                    sd += StringTable.BnU() + t.SoldDocNum;
                }

                if (!string.IsNullOrEmpty(t.SoldDate))
                {
                    sd += StringTable.Vi() + t.SoldDate + StringTable.Ti();
                }

                if (!string.IsNullOrEmpty(t.SoldSum))
                {
                    sd += StringTable.bUC() + t.SoldSum + StringTable.bUa();
                }

                sd += StringTable.BJ();
            }

            return sd;
        }

        /// <summary>
        /// Builds a comment wrapped in VK and aB from an additional contract. The start-date text
        /// appears only when both the task amount and the contract amount are non-zero and differ;
        /// the finish-date text appears only when DateFinish parses as a date. When neither applies
        /// the result is an empty string.
        /// </summary>
        private static string BuildAdditionalContractText(OBVEVO.Domain.Procedures.AdditionalContractInfo additionalContract, global::CreditorRegistry.ManagerProcedureTeamDataSet.TeamRow task)
        {
            string commentHtml = string.Empty;
            string s = string.Empty;

            decimal taskClaims = default;

            if (!task.IsAmountNull())
            {
                taskClaims = task.Amount;
            }


            decimal contractClaim = default;

            // Conversions.ToDecimal parses the string with culture-aware rules and throws
            // InvalidCastException for non-numeric text.
            if (!string.IsNullOrEmpty(additionalContract.Amount))
            {
                contractClaim = Conversions.ToDecimal(additionalContract.Amount);
            }

            // Example: task amount 1000 and contract amount 1200 with a start date produce the
            // start text; equal amounts, or either one zero, produce none. The non-short-circuit &
            // evaluates all three comparisons, which here only read locals.
            if (taskClaims != 0 & contractClaim != 0 & taskClaims != contractClaim)
            {
                if (!string.IsNullOrEmpty(additionalContract.DateStart))
                {
                    s = StringTable.bUc() + additionalContract.DateStart + StringTable.bhw();
                }
            }

            string f = string.Empty;
            DateTime dtFinish = DateTime.MinValue;

            // A failed TryParse leaves dtFinish at MinValue, so the check below treats unparsable
            // and missing dates alike; the output uses the original string, not a reformatted
            // date.
            if (!string.IsNullOrEmpty(additionalContract.DateFinish))
            {
                DateTime.TryParse(additionalContract.DateFinish, out dtFinish);
            }

            if (dtFinish != DateTime.MinValue)
            {
                f = string.Concat(StringTable.bhX(), additionalContract.DateFinish);
            }

            if (!string.IsNullOrEmpty(s) | !string.IsNullOrEmpty(f))
            {
                commentHtml += StringTable.VK();
                if (!string.IsNullOrEmpty(s))
                {
                    commentHtml += s;
                }

                // LocalText487 joins the two parts only when both exist; otherwise f is appended
                // alone, and it is empty when only s was set.
                if (!string.IsNullOrEmpty(s) & !string.IsNullOrEmpty(f))
                {
                    commentHtml += StringTable.LocalText487() + f;
                }
                else
                {
                    commentHtml += f;
                }

                commentHtml += StringTable.aB();
            }

            return commentHtml;
        }

        /// <summary>
        /// Returns one of three long-format dates from the record found by FindActiveSaleRecord,
        /// chosen by which StringTable key dateFormat equals. Returns an empty string when no
        /// record is found, when task.A.au is zero, or when dateFormat matches no key.
        /// </summary>
        protected string GetAddressForKind(string dateFormat)
        {
            bool execTaskFound = false;
            var task = this.FindActiveSaleRecord(ref execTaskFound);

            if (task == null || task.A.au == 0)
            {
                return string.Empty;
            }

            if (Operators.CompareString(dateFormat, StringTable.bUD(), false) == 0)
            {
                return global::AmaCore.CommonHelpers.FormatDate(task.A[0].h, global::AmaCore.CommonHelpers.DateMode.Long);
            }

            if (Operators.CompareString(dateFormat, StringTable.bUd(), false) == 0)
            {
                return global::AmaCore.CommonHelpers.FormatDate(task.A[0].I, global::AmaCore.CommonHelpers.DateMode.Long);
            }

            // For this key, when bb() is true the fixed CW text is returned instead of a date.
            if (Operators.CompareString(dateFormat, StringTable.bUE(), false) == 0)
            {
                if (!task.A[0].bb())
                {
                    return global::AmaCore.CommonHelpers.FormatDate(task.A[0].q, global::AmaCore.CommonHelpers.DateMode.Long);
                }
                else
                {
                    return StringTable.CW();
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Loads the rows for abjx into a new dataset, filters them with an expression built from
        /// the bUe template and the number 10, orders them by GetRowName, and writes one XML
        /// element per distinct item.a value. Returns the document's InnerXml, which has no XML
        /// declaration because none is added.
        /// </summary>
        protected string BuildXmlSummary()
        {
            var filterList = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::DataAccess.DataSetLoader.FillRecords(abjx, filterList);

            string expression = string.Format(StringTable.bUe(), 10);

            var data = filterList.A.Select(expression);
            var orderedData = data.OrderBy(DelegateCache.Instance.GetRowName);

            var xd = new System.Xml.XmlDocument();
            System.Xml.XmlNode probsRoot = xd.CreateElement(StringTable.bUF());
            xd.AppendChild(probsRoot);

            // ArrayList keeps the item.a values already written; IndexOf is a linear scan, so each
            // row costs a pass over the list.
            var comments = new ArrayList();

            foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow item in orderedData)
            {
                // Because rows are sorted first, the first row in that order wins for each item.a
                // value and later duplicates are dropped.
                if (comments.IndexOf(item.a) == -1)
                {
                    System.Xml.XmlNode probl = xd.CreateElement(StringTable.bjn());
                    System.Xml.XmlNode n = xd.CreateElement(StringTable.Ks());
                    n.InnerText = item.Status;
                    probl.AppendChild(n);
                    n = xd.CreateElement(StringTable.WD());
                    // The second child holds Comment, Details, Tag and Marker joined by JoinParts
                    // in Standard mode.
                    n.InnerText = global::AmaCore.TextUtils.JoinParts(item.Comment, item.Details, item.Tag, item.Marker, global::AmaCore.TextUtils.JoinMode.Standard);
                    probl.AppendChild(n);
                    probsRoot.AppendChild(probl);

                    comments.Add(item.a);
                }
            }

            return xd.InnerXml;
        }

        /// <summary>
        /// Delegates to AppendDocumentHeader with the first row of Loans().A; addDob defaults to
        /// true.
        /// </summary>
        private void AppendDetails(System.Text.StringBuilder sb, bool addDob = true)
        {
            global::DataSync.ProcedureService.AppendDocumentHeader(Loans().A[0], sb, addDob);
        }

        /// <summary>
        /// Declines the full name from the first row of Items().A into the genitive case.
        /// </summary>
        public string GetFullNameGenitive()
        {
            return global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(Items().A[0], null, null), OBVEVO.Domain.Declension.Padezh.Genitive);
        }

        /// <summary>
        /// Static form of GetFullNameGenitive for a caller-supplied debtor row, needing no report
        /// instance.
        /// </summary>
        public static string GetFullNameGenitiveFor(global::DataSync.DebtorTable.DebtorRow debtor)
        {
            return global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), OBVEVO.Domain.Declension.Padezh.Genitive);
        }

        /// <summary>
        /// Declines the full name into one of five supported cases; any other value returns the ao
        /// text from StringTable unchanged.
        /// </summary>
        private string GetFullNameInCase(OBVEVO.Domain.Declension.Padezh padezh)
        {
            var declDto = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(Items().A[0], null, null);
            string retVal = StringTable.ao();
            switch (padezh)
            {
                case OBVEVO.Domain.Declension.Padezh.Genitive:
                    retVal = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(declDto, OBVEVO.Domain.Declension.Padezh.Genitive);
                    break;

                case OBVEVO.Domain.Declension.Padezh.Dative:
                    retVal = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(declDto, OBVEVO.Domain.Declension.Padezh.Dative);
                    break;

                case OBVEVO.Domain.Declension.Padezh.Accusative:
                    retVal = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(declDto, OBVEVO.Domain.Declension.Padezh.Accusative);
                    break;

                case OBVEVO.Domain.Declension.Padezh.Ablative:
                    retVal = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(declDto, OBVEVO.Domain.Declension.Padezh.Ablative);
                    break;

                case OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition:
                    retVal = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(declDto, OBVEVO.Domain.Declension.Padezh.PrepositionalNoPreposition);
                    break;
            }

            return retVal;
        }

        /// <summary>
        /// Wraps the debtor name in a template chosen by debt-type GUID, passing the name as
        /// argument {0}. An unknown GUID returns the plain name, and an empty name is returned
        /// without lookup.
        /// </summary>
        private string GetCaseTemplate(System.Guid debtType)
        {
            var str = this.BuildDebtorName(Items().A[0]);
            if (!string.IsNullOrEmpty(str))
            {
                // The map is rebuilt on every call; each key string must be a valid GUID or the
                // Guid constructor throws FormatException, and a repeated key would make the
                // initializer throw ArgumentException. Only three templates are used: RX, bUg and
                // LocalText563.
                var msgs = new System.Collections.Generic.Dictionary<System.Guid, string>
                {
                    { new System.Guid(StringTable.bUf()), StringTable.RX() },
                    { new System.Guid(StringTable.bUG()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUH()), StringTable.RX() },
                    { new System.Guid(StringTable.bUh()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUI()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUi()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUJ()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUj()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUK()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUk()), StringTable.RX() },
                    { new System.Guid(StringTable.bUL()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUl()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUM()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUm()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUN()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUn()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUO()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUo()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUP()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUp()), StringTable.LocalText563() },
                    { new System.Guid(StringTable.bUQ()), StringTable.LocalText563() },
                    { new System.Guid(StringTable.bUq()), StringTable.LocalText563() },
                    { new System.Guid(StringTable.bUR()), StringTable.LocalText563() },
                    { new System.Guid(StringTable.bUr()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUS()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUs()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUT()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUt()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUU()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUu()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUV()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUv()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUW()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUw()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUX()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUx()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUY()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUy()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUZ()), StringTable.bUg() },
                    { new System.Guid(StringTable.bUz()), StringTable.RX() },
                    { new System.Guid(StringTable.buA()), StringTable.RX() },
                    { new System.Guid(StringTable.bua()), StringTable.RX() },
                    { new System.Guid(StringTable.buB()), StringTable.RX() },
                };

                if (msgs.ContainsKey(debtType))
                {
                    str = string.Format(msgs[debtType], str);
                }
            }
            return str;
        }

        /// <summary>
        /// Formats a date string into a claim-date line with two values in one of two templates. If
        /// the string does not parse, the buc template is filled with two empty strings.
        /// </summary>
        private string FormatDateLine(string dateString)
        {
            var str = string.Empty;
            var str2 = string.Empty;
            var claimdatestr = string.Empty;
            if (DateTime.TryParse(dateString, out var dateField))
            {
                if (IsSpecialProduct())
                {
                    str2 = global::AmaCore.CommonHelpers.FormatDate(dateField, global::AmaCore.CommonHelpers.DateMode.Long);
                    // Hour and minute are padded to two digits and joined with bbl and bub; for
                    // example 9:05 gives "09" and "05".
                    str = dateField.Hour.ToString().PadLeft(2, '0') + StringTable.bbl() + dateField.Minute.ToString().PadLeft(2, '0') + StringTable.bub();
                    claimdatestr = string.Format(StringTable.buC(), str2, str);
                }
                else
                {
                    // ToShortDateString follows the current culture, so this line's format depends
                    // on the thread culture.
                    str2 = dateField.ToShortDateString();
                    str = global::AmaCore.CommonHelpers.FormatDateOrEmpty(dateField);
                    claimdatestr = string.Format(StringTable.buc(), str2, str);
                }
            }

            else
            {
                claimdatestr = string.Format(StringTable.buc(), str2, str);
            }

            return claimdatestr;
        }

        /// <summary>
        /// Sums Amount over task.E for the rows loaded for abjx and returns the absolute value of
        /// the total, not the sum of absolute values: amounts -300 and 100 give 200. The final
        /// double conversion can lose decimal precision for very large or very exact amounts.
        /// </summary>
        private double GetTotalAmount()
        {
            var task = global::AppointmentSync.AccountRepository2.LoadRowsPosted(abjx);
            decimal num;
            num = default;
            foreach (var debt in task.E)
            {
                num += debt.Amount;
            }

            return Convert.ToDouble(Math.Abs(num));
        }
    }
}
