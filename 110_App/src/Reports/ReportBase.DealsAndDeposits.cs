/*
 * Builds text and XML fragments for a procedure report from data-set rows and JSON held in row
 * fields. BuildDealsXml turns a JSON deal list into repeated Table elements, and it runs each
 * value through FormatAmount or CleanText before wrapping it in a CDATA section.
 * GetTransferredAmount reads deposit JSON from the first procedure row and feeds both
 * BuildLimitWarning and BuildLimitNote, which share the 25000 threshold. BuildRows, GetStatusDate
 * and BuildDepositReport build and order report rows from document, account and registry data.
 * Several methods index row 0 of tables returned by Loans(), Taxes() or Items(), so those tables
 * need at least one row before the calls.
 */
using System;
using System.Xml;
using System.Text;
using System.Linq;
using System.Data;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using App.Data4;
using App.Resources;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// The result is a run of sibling Table elements with no enclosing root, so the caller must
        /// embed it inside an element of its own. It returns an empty string when there are no
        /// procedure rows, when the deal-list field is null or empty, or when no deal passes the
        /// date filter.
        /// </summary>
        private string BuildDealsXml()
        {
            // With no procedure rows there are no deals to list, and stopping here also keeps the
            // row-0 access below from running.
            if (Loans().Procedures.Rows.Count == 0) return string.Empty;
            var procedureRow = abiv.Procedures[0];
            // A null Column46 flag and an empty deal-list string are handled the same way, so
            // neither reaches the JSON deserializer.
            if (procedureRow.IsColumn46Null() || string.IsNullOrEmpty(procedureRow.СписокСделокДляПостановки))
                return string.Empty;

            string result;
            // The document is never filled. It only creates CDATA sections, whose OuterXml wraps
            // raw text so that characters such as < or & survive without escaping.
            XmlDocument doc = new XmlDocument();
            // The JSON is deserialized into BankrupsyModel and only its Сделки list is kept.
            // Malformed JSON makes the serializer throw, and that exception propagates out of this
            // method.
            var dts = new JavaScriptSerializer().Deserialize<OBVEVO.Domain.Deals.BankrupsyModel>(procedureRow.СписокСделокДляПостановки).Сделки;
            // A missing list becomes an empty one, so the loop runs zero times and the method
            // returns an empty string rather than failing.
            if (dts == null)
            {
                dts = new List<OBVEVO.Domain.Deals.Сделки>();
            }
            StringBuilder xml = new StringBuilder();
            // The 1-based row number rises only for deals that pass the filter, so the numbers
            // stay contiguous even when some deals are filtered out.
            int i = 1;
            // MinValue acts as the marker for "no cutoff": while oldPeriod keeps it, the filter
            // below lets every deal through.
            var oldPeriod = DateTime.MinValue;
            var newPeriod = DateTime.MinValue;
            if (!procedureRow.IsOldPeriodSubjectAvoidanceNull())
            {
                oldPeriod = procedureRow.OldPeriodSubjectAvoidance;
                // The lower bound is three years before the stored date, on the same month and
                // day. AddYears turns 29 February into 28 February when the target year is not a
                // leap year.
                newPeriod = procedureRow.OldPeriodSubjectAvoidance.AddYears(-3);
            }
            // When a cutoff is set, deals whose date text equals "дата не установлена" are
            // dropped. Other dates are parsed with Convert.ToDateTime under the current culture
            // and kept if they fall on or after newPeriod, and text that will not parse throws.
            // The stored cutoff itself is never used as an upper bound.
            foreach (var ды in dts.Where(x => (oldPeriod == DateTime.MinValue) || x.Договор.Дата != "дата не установлена" && Convert.ToDateTime(x.Договор.Дата) >= newPeriod))
            {
                xml.Append(
                    "<Table>");
                xml.AppendFormat(
                    @"<ТаблицаРезультатаПроверки_НомерСтроки>{0}</ТаблицаРезультатаПроверки_НомерСтроки>",
                    doc.CreateCDataSection(i.ToString()).OuterXml);
                xml.AppendFormat(
                    @"<Контрагент>{0}</Контрагент>",
                    doc.CreateCDataSection(ды.Контрагент.Наименование).OuterXml);
                var amount = FormatAmount(ды.Договор.Сумма);
                xml.AppendFormat(
                    @"<Сумма>{0}</Сумма>",
                    doc.CreateCDataSection(amount).OuterXml);
                xml.AppendFormat(
                    @"<Название>{0}</Название>",
                    doc.CreateCDataSection(ды.Договор.Название).OuterXml);
                xml.AppendFormat(
                    @"<Номер>{0}</Номер>",
                    doc.CreateCDataSection(ды.Договор.Номер).OuterXml);
                xml.AppendFormat(
                    @"<Дата>{0}</Дата>",
                    doc.CreateCDataSection(ды.Договор.Дата).OuterXml);
                // Boolean ToString yields "True" or "False", which is lowered to "true" or
                // "false".
                xml.AppendFormat(
                    @"<Подозрительная>{0}</Подозрительная>",
                    doc.CreateCDataSection(ды.Подозрительная.ToString().ToLower()).OuterXml);
                // The detailed analysis may hold HTML. CleanText turns paragraph and div ends into
                // line breaks and strips the remaining tags.
                xml.AppendFormat(
                    @"<ПодробныйАнализ>{0}</ПодробныйАнализ>",
                    doc.CreateCDataSection(CleanText(ды.ПодробныйАнализ)).OuterXml);
                xml.AppendFormat(
                    @"<ИННКонтрагента>{0}</ИННКонтрагента>",
                    doc.CreateCDataSection(ды.Контрагент.Инн).OuterXml);
                xml.AppendFormat(
                    @"<ОГРНКонтрагента>{0}</ОГРНКонтрагента>",
                    doc.CreateCDataSection(ды.Контрагент.ОГРН).OuterXml);
                xml.AppendFormat(
                    @"<АдресКонтрагента>{0}</АдресКонтрагента>",
                    doc.CreateCDataSection(ды.Контрагент.Адрес).OuterXml);
                // Each execution entry of the deal becomes one Файлы element inside this list
                // element, in the order the JSON gave them.
                xml.Append(
                    @"<СписокДокументовИСведений>");
                foreach (OBVEVO.Domain.Deals.Исполнение исполнение in ды.Исполнение)
                {
                    xml.Append(
                       @"<Файлы>");

                    // The date element always carries the tag Получено and falls back to Передано
                    // when Получено is empty. The ТаблицаСправочника_ДатаДокументаСведений element
                    // opened here is closed right after the branch.
                    if (!string.IsNullOrEmpty(исполнение.Получено))
                    {
                        xml.Append(
                            @"<ТаблицаСправочника_ДатаДокументаСведений>");
                        xml.AppendFormat(
                            @"<Получено>{0}</Получено>",
                            doc.CreateCDataSection(исполнение.Получено).OuterXml);
                    }
                    else
                    {
                        xml.Append(
                            @"<ТаблицаСправочника_ДатаДокументаСведений>");
                        xml.AppendFormat(
                            @"<Получено>{0}</Получено>",
                            doc.CreateCDataSection(исполнение.Передано).OuterXml);
                    }
                    xml.Append(
                        @"</ТаблицаСправочника_ДатаДокументаСведений>");

                    xml.AppendFormat(
                        @"<ТипДокумента>{0}</ТипДокумента>",
                        doc.CreateCDataSection(исполнение.Тип).OuterXml);
                    xml.AppendFormat(
                        @"<Описание>{0}</Описание>",
                        doc.CreateCDataSection(исполнение.Назначение).OuterXml);
                    xml.AppendFormat(
                        @"<ДокНазвание>{0}</ДокНазвание>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Платежный_документ_название).OuterXml);
                    xml.AppendFormat(
                        @"<ДокНомер>{0}</ДокНомер>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Платежный_документ_номер).OuterXml);
                    // The payment amount goes through the same dot-to-culture-separator parsing as
                    // the deal amount, so both are formatted the same way.
                    var sum = FormatAmount(исполнение.Сумма);
                    xml.AppendFormat(
                        @"<СуммаДок>{0}</СуммаДок>",
                        doc.CreateCDataSection(sum).OuterXml);
                    xml.AppendFormat(
                        @"<Вид_имущества>{0}</Вид_имущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Вид_имущества).OuterXml);
                    xml.AppendFormat(
                        @"<НаименованиеВидИмущества>{0}</НаименованиеВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Наименование).OuterXml);
                    xml.AppendFormat(
                        @"<ПлощадьВидИмущества>{0}</ПлощадьВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Площадь).OuterXml);
                    xml.AppendFormat(
                        @"<АдресВидИмущества>{0}</АдресВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Адрес).OuterXml);
                    xml.AppendFormat(
                        @"<КадастровыйНомер>{0}</КадастровыйНомер>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Кадастровый_номер).OuterXml);
                    xml.AppendFormat(
                        @"<ГодВыпускаВидИмущества>{0}</ГодВыпускаВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Год_выпуска).OuterXml);
                    xml.AppendFormat(
                        @"<VINВидИмущества>{0}</VINВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.VIN).OuterXml);
                    xml.AppendFormat(
                        @"<НаименованиеЦБ>{0}</НаименованиеЦБ>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Наименование).OuterXml);
                    xml.AppendFormat(
                        @"<ЭмитентЦБ>{0}</ЭмитентЦБ>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Эмитент).OuterXml);
                    xml.AppendFormat(
                        @"<КоличествоВидИмущества>{0}</КоличествоВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Количество).OuterXml);
                    xml.AppendFormat(
                        @"<КраткоеНаименованиеВидИмущества>{0}</КраткоеНаименованиеВидИмущества>",
                        doc.CreateCDataSection(исполнение.Дополнительные_поля.Краткое_наименование).OuterXml);
                    xml.Append(
                       @"</Файлы>");
                }
                xml.Append(
                    @"</СписокДокументовИСведений>");
                xml.Append(
                    "</Table>");

                i++;
            }
            // The StringBuilder is returned as text, not parsed; well-formedness depends on the
            // fixed tag pairs appended above.
            result = xml.ToString();
            return result;
        }

        /// <summary>
        /// Удаление тегов.
        /// </summary>
        /// <param name="value">Строка с тегами.</param>
        /// <returns>Строка без тегов.</returns>
        private string CleanText(string value)
        {
            // Null and empty input are returned unchanged, so a null analysis stays null and no
            // Replace call is made on it.
            if (string.IsNullOrEmpty(value)) return value;
            // The lazy quantifier matches each tag on its own, so text between tags survives:
            // "a<b>c</b>" becomes "ac". Because "." does not match a newline, a tag that spans
            // lines is left in place.
            string openAndClosingTags = "<.*?>";
            string replacement = Environment.NewLine;
            // Closing p and div tags become line breaks and each opening p gets a break after it;
            // then every tag is removed and the ends trimmed. Trace: "<p>One</p><p>Two</p>"
            // becomes "<p>\nOne\n<p>\nTwo\n", then "\nOne\n\nTwo\n", then "One\n\nTwo".
            string result = Regex.Replace(
                value.Replace(
                    "</p>",
                    replacement).Replace(
                    "</div>",
                    Environment.NewLine).Replace(
                    "<p>", "<p>" + Environment.NewLine),
                openAndClosingTags,
                string.Empty).Trim();               
            return result;
        }

        private string FormatAmount(string value)
        {
            decimal t;
            // Every dot is swapped for the current culture's currency decimal separator before
            // parsing. Under a comma culture, "1234.50" becomes "1234,50" and parses to 1234.50m,
            // which FormatCurrency then renders.
            if (decimal.TryParse(value.Replace(".", System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator), out t))
                return AmaCore.TextUtils.FormatCurrency(t);
            // Text that will not parse as a decimal is returned exactly as given, so non-numeric
            // amounts still appear in the output.
            return value;
        }

        private void LoadExecutions(ref List<CreditorRegistry.BankContactCollection.ContactRow> profileMoves)
        {
            // The lookup name is built from columns 02, 04 and 03 of the first manager row and
            // searched together with Column30 under an empty owner Guid. The caller's list
            // reference is then replaced by the found contacts.
            var sortMoves = DataAccess.AddressRepository.FindByNameAndOwner(AmaCore.TextUtils.FormatPersonName(Taxes().Managers[0].Column02, Taxes().Managers[0].Column04, Taxes().Managers[0].Column03), Taxes().Managers[0].Column30, Guid.Empty);
            profileMoves = sortMoves.Contacts.ToList();
        }

        public DataAccess.ReportBuilder.ReportRecord BuildReportModel(Guid procedureId)
        {
            var pr = Taxes().Managers[0];
            var applicantManager = new DataAccess.ReportBuilder.ReportRecord();
            // Only the first character of the contract code is upper-cased and the rest is kept as
            // is: "abc" gives "Abc". Footer below upper-cases the whole code instead.
            applicantManager.Patronymic = string.Concat(this.GetContractCode()[0].ToString().ToUpper(), this.GetContractCode().Substring(1));
            applicantManager.Gender = Loans().Procedures[0];
            // Joint ownership picks the genitive full name; otherwise the first item's name is
            // used.
            if (RecordHelper.IsJointOwnershipInDb(Loans().Procedures[0].OwnershipId))
            {
                applicantManager.Surname = GetFullNameGenitive();
            }
            else
            {
                applicantManager.Surname = GetFirstItemName();
            }
            applicantManager.FirstName = GetAbbreviatedName(false);
            // A null Column25 becomes empty, and an empty value of either origin falls back to
            // columns 07, 06, 08 and 09 joined by JoinParts.
            applicantManager.Company = pr.IsColumn25Null() ? string.Empty : pr.Column25;
            if (string.IsNullOrEmpty(applicantManager.Company))
                applicantManager.Company = AmaCore.TextUtils.JoinParts(pr.Column07, pr.Column06, pr.Column08, pr.Column09, AmaCore.TextUtils.JoinMode.Standard);
            applicantManager.Department = GetNominativeText();
            applicantManager.Division = Taxes().Managers[0].Column12;
            // A null Column41 is stored as an empty string so the record never carries a
            // DBNull-derived value.
            if (Taxes().Managers[0].IsColumn41Null()) applicantManager.FallbackValue = string.Empty;
            else applicantManager.FallbackValue = Taxes().Managers[0].Column41;
            applicantManager.Notes = Taxes().Managers[0].Column16;
            applicantManager.Title = Items().Creditors[0].Id;
            applicantManager.Code = Items().Creditors[0].IsBank;
            applicantManager.Number = Items().Creditors[0].NacList;
            applicantManager.Subtitle = this.GetFirstPersonName();
            applicantManager.Footer = GetContractCode().ToString().ToUpper();
            applicantManager.Copies = Taxes().Managers[0].Column29;
            return applicantManager;
        }

        /// <summary>
        /// CalculateTotal, CalculateBalance and CountRecords share one pattern. They take a date
        /// from the dataset through GetDocumentDate and ask the loader for the procedure's sum,
        /// B-sum or record count as of that date.
        /// </summary>
        public static decimal CalculateTotal(CreditorRegistry.ManagerProcedureDataSet doc, Guid procedureId)
        {
            var caseInfo = GetDocumentDate(doc);
            return DataAccess.DataSetLoader2.GetSumAtDate(procedureId, caseInfo);
        }
        public static decimal CalculateBalance(CreditorRegistry.ManagerProcedureDataSet doc, Guid procedureId)
        {
            var caseInfo = GetDocumentDate(doc);
            return DataAccess.DataSetLoader2.GetSumAtDateB(procedureId, caseInfo);
        }
        public static long CountRecords(CreditorRegistry.ManagerProcedureDataSet doc, Guid procedureId)
        {
            var caseInfo = GetDocumentDate(doc);
            return DataAccess.DataSetLoader2.GetCountAt(procedureId, caseInfo);
        }

        /// <summary>
        /// Each internal document row yields one ReportRow, except rows skipped by the check below.
        /// Participant data comes from the account entries, and the document type comes from
        /// sdDocs.
        /// </summary>
        private List<ReportRow> BuildRows(List<CreditorRegistry.AccountSet.AccountEntry> listCreditorPersonInfo, List<CreditorRegistry.InternalDataSet.InternalDataRow> docs, List<DataSync.AccountDataSet.AccountRow> sdDocs)
        {
            List<ReportRow> documentList = new List<ReportRow>();
            foreach (var d in docs)
            {
                // A row with Notes, Quantity and a non-zero Bytes value is skipped when the first
                // row without Notes that has the same Count also has non-zero Bytes. First throws
                // InvalidOperationException if no such row exists.
                if (!d.IsNotesNull() && !d.IsQuantityNull() && d.Bytes != 0)
                {
                    if (docs.Where(x => x.IsNotesNull()).First(x => x.Count == d.Count).Bytes != 0)
                        continue;
                }
                // Every document needs a type row whose Code equals its DocTypeRegId; otherwise
                // First throws.
                var needDocType = sdDocs.First(x => x.Code == d.DocTypeRegId);
                ReportRow dl = new ReportRow();
                dl.Info_mid(d.ProductId);
                if (needDocType.IsCodeRegNull())
                    dl.Type_mid(GARTARO.Domain.AccountingGroupsEnum.NotDefined);
                else
                    dl.Type_mid((GARTARO.Domain.AccountingGroupsEnum)needDocType.CodeReg);
                CreditorRegistry.AccountSet.AccountEntry UDP = null;
                // Without a Token the participant is chosen by type code: 1 takes the first
                // IsStatusOne entry, 4 IsStatusTwo and 3 IsStatusThree. Any other code, or a null
                // code, leaves it null. With a Token the entry whose Code equals Bytes is used.
                if (d.IsTokenNull())
                {
                    if (!needDocType.IsCodeRegNull())
                    {
                        if (needDocType.CodeReg == 1)
                            UDP = listCreditorPersonInfo.FirstOrDefault(x => x.IsStatusOne);
                        else if (needDocType.CodeReg == 4)
                            UDP = listCreditorPersonInfo.FirstOrDefault(x => x.IsStatusTwo);
                        else if (needDocType.CodeReg == 3)
                            UDP = listCreditorPersonInfo.FirstOrDefault(x => x.IsStatusThree);
                    }
                }
                else UDP = listCreditorPersonInfo.FirstOrDefault(x => x.Code == d.Bytes);

                // When no participant is found, the row gets an empty Guid, stage New and empty
                // captions. The event text then depends on CodeReg: 2 gives the
                // specific-participant caption, 0 puts the applicant-and-manager caption into UDP,
                // and anything else gives the upper-cased procedure caption.
                if (UDP == null)
                {
                    dl.UDP_GUID(System.Guid.Empty);
                    dl.Class_mid(RecordHelper.ProcessStage.New);
                    dl.UDP(string.Empty);
                    dl.UDP_mid(string.Empty);

                    if (!needDocType.IsCodeRegNull() && needDocType.CodeReg == 2)
                        dl.Event_mid(StringTable.SpecificParticipantCaption());
                    else if (!needDocType.IsCodeRegNull() && needDocType.CodeReg == 0)
                    {
                        dl.UDP(StringTable.ApplicantAndManagerCaption());
                        dl.Event_mid(string.Empty);
                    }
                    else
                        dl.Event_mid(string.Format(StringTable.ProcedureCaptionFormat()).ToUpper());
                }
                else
                {
                    // The person is loaded by PersonId and its first contact is used, so the load
                    // must return at least one contact.
                    var person = DataAccess.AddressRepository.LoadByKey(UDP.PersonId, null, null).Contacts[0];
                    dl.UDP_GUID(UDP.Id);
                    dl.Class_mid((RecordHelper.ProcessStage)Convert.ToInt32(UDP.Kind));
                    dl.UDP(UDP.Caption);
                    dl.UDP_mid(AmaCore.TextUtils.JoinParts(person.LastName, person.FirstName, person.MiddleName, person.ShortName, AmaCore.TextUtils.JoinMode.Standard));
                    // The event text may be set up to three times and the last write wins:
                    // Description first, then the name-with-note format, then a format chosen by
                    // Kind 1 to 6. A Kind outside 1 to 6 keeps the earlier text.
                    dl.Event_mid(!UDP.IsDescriptionNull() ? UDP.Description : string.Empty);

                    if (!UDP.IsDescriptionNull() && UDP.Note != string.Empty)
                        dl.Event_mid(string.Format(StringTable.NameWithNoteFormat(), dl.UDP_mid(), UDP.Note));
                    if (!UDP.IsKindNull() && UDP.Kind == 1)
                        dl.Event_mid(string.Format(StringTable.EventKind1Format(), dl.UDP_mid()));
                    else if (!UDP.IsKindNull() && UDP.Kind == 2)
                        dl.Event_mid(string.Format(StringTable.EventKind2Format(), dl.UDP_mid()));
                    else if (!UDP.IsKindNull() && UDP.Kind == 3)
                        dl.Event_mid(string.Format(StringTable.EventKind3Format(), dl.UDP_mid()));
                    else if (!UDP.IsKindNull() && UDP.Kind == 4)
                        dl.Event_mid(string.Format(StringTable.EventKind4Format(), dl.UDP_mid()));
                    else if (!UDP.IsKindNull() && UDP.Kind == 5)
                        dl.Event_mid(string.Format(StringTable.EventKind5Format(), dl.UDP_mid()));
                    else if (!UDP.IsKindNull() && UDP.Kind == 6)
                        dl.Event_mid(string.Format(StringTable.EventKind6Format(), dl.UDP_mid()));
                }
                dl.InfoType_mid(d.Description);
                int delStatus = d.Count;
                // The masks equal 3 or 0: 3 & -1 is 3 and 3 & -0 is 0. With a non-zero Discount,
                // Count 1 or 3 takes the first branch and Count 0 or 2 the second. With a zero
                // Discount, Count 0 or 1 takes the first branch and 2 or 3 the second.
                if (delStatus == 1 || delStatus == (3 & -((d.Discount != 0) ? 1 : 0)))
                {
                    dl.DeletedDoc_Status_mid(true);
                    dl.countReq_mid(d.Discount);
                }
                else if (delStatus == 2 || delStatus == (3 & -((d.Discount == 0) ? 1 : 0)))
                {
                    dl.DeletedDoc_Status_mid(false);
                    dl.NotReq_mid(d.Tax);
                }
                dl.PointN_mid(d.UpdatedAt);
                dl.Link_mid(AppointmentSync.AccountRepository2.FormatDescription(d, false));
                dl.NomT_mid(d.Count);
                // Notes must hold Guid text; any other string makes the Guid constructor throw
                // FormatException.
                if (!d.IsNotesNull())
                    dl.documentId_mid(new Guid?(new Guid(d.Notes)));
                documentList.Add(dl);
            }
            return documentList;
        }

        private void GetStatusDate(ReportRowList conclusion)
        {
            // The rounded-corners setting is checked first, so it overrides the legacy-format
            // setting when both are on.
            if (AmaCore.AppConfig.Current().UseRoundedCorners)
            {
                conclusion.SetDocumentList(conclusion.GetDocumentList().OrderBy(x => x.StartDate).ToList());
            }
            else if (AmaCore.AppConfig.Current().UseLegacyFormat)
            {
                // Rows are first sorted by GroupKey and CloseDate and then regrouped by kind flag
                // from first to seventh. Because OrderBy is stable, the earlier order survives
                // inside each group. A row with no flag is left out, and a row with several flags
                // appears once for each flag.
                conclusion.SetDocumentList(conclusion.GetDocumentList().OrderBy(x => x.GroupKey).ThenBy(x => x.CloseDate).ToList());
                List<ReportRow> docs = new List<ReportRow>();
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindFirst));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindSecond));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindThird));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindFourth));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindFifth));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindSixth));
                docs.AddRange(conclusion.GetDocumentList().Where(x => x.IsKindSeventh));
                conclusion.SetDocumentList(docs);
            }
            else
            {
                // The default order is Label, then EventDate within the same label.
                conclusion.SetDocumentList(conclusion.GetDocumentList().OrderBy(x => x.Label).ThenBy(x => x.EventDate).ToList());
            }
        }

        private string BuildLimitWarning()
        {
            StringBuilder defaultCondition = new StringBuilder();

            // The block appears only when the transferred amount is strictly above 25000. At
            // exactly 25000 the result is empty, which matches BuildLimitNote treating 25000 as
            // within the limit.
            if (GetTransferredAmount() > 25000)
            {
                defaultCondition.Append(@"<ТаблицаСправочника_ДополнительныеСведения>");
                defaultCondition.Append(@"<ТаблицаСправочника_ПоискСделок_КоличествоИтераций>6</ТаблицаСправочника_ПоискСделок_КоличествоИтераций>");
                defaultCondition.Append(@"<ТаблицаСправочника_ПоискСделок_ИнтервалПоиска>30</ТаблицаСправочника_ПоискСделок_ИнтервалПоиска>");
                defaultCondition.Append(@"<ТаблицаСправочника_ПоискСделок_НажатиеДатыПредыдущегоДоговора>true;</ТаблицаСправочника_ПоискСделок_НажатиеДатыПредыдущегоДоговора>");
                defaultCondition.Append(@"<ТаблицаСправочника_ПеревестиНаДепозит>true;</ТаблицаСправочника_ПеревестиНаДепозит>");
                defaultCondition.Append(@"<ТаблицаСправочника_СуммаЗачислитьНаДепозит>0</ТаблицаСправочника_СуммаЗачислитьНаДепозит>");
                defaultCondition.Append(@"<ТаблицаСправочника_ЗаявительФЛ>false;</ТаблицаСправочника_ЗаявительФЛ>");
                defaultCondition.Append(@"<ТаблицаСправочника_ИмяНедвижимость>false;</ТаблицаСправочника_ИмяНедвижимость>");
                defaultCondition.Append(@"<ТаблицаСправочника_Все_файлы>true;</ТаблицаСправочника_Все_файлы>");
                defaultCondition.Append(@"</ТаблицаСправочника_ДополнительныеСведения>");
            }
            return defaultCondition.ToString();
        }

        public string BuildDepositReport()
        {
            StringBuilder report = new StringBuilder();
            report.AppendFormat(StringTable.DepositReportHeaderFormat(), GetAblativeName());
            report.AppendFormat(StringTable.DepositReportOwnerFormat(), GetFullNameGenitive());
            report.Append(StringTable.DepositReportTableStart());
            StringBuilder rows = new StringBuilder();
            // Published account flags are listed in creation order; unpublished ones are skipped,
            // and their position is not numbered.
            var accounts = AppointmentSync.AccountRepository2.LoadRowsPosted(abjx);
            int number = 1;
            foreach (var deposit in accounts.Flags.OrderBy(x => x.CreatedDate))
            {
                if (!deposit.IsPublished)
                    continue;
                // The remaining amount starts from the absolute value of the flag amount. When
                // Field16 is set, it is reduced by the sum of the ledger entries of the first
                // linked registry as of the current moment.
                decimal rest = Math.Abs(deposit.Amount);
                if (!deposit.IsField16Null())
                {
                    var registry = new CreditorRegistry.CreditorRegistryDataSet();
                    DataAccess.AmountQueries.FillLogged(deposit.ItemId, registry, null, null);
                    if (registry.Registries.Rows.Count > 0)
                    {
                        DataAccess.LedgerRepository.FillByGuidAndDate(registry.Registries[0].Id, DateTime.Now, registry, null);
                        decimal paid = 0;
                        foreach (var entry in registry.Entries)
                        {
                            paid += entry.Amount;
                        }
                        rest -= paid;
                    }
                }
                // Only non-zero remainders produce a line, and the counter rises only then, so
                // line numbers stay contiguous. A negative remainder, when payments exceed the
                // amount, is still printed.
                if (rest != 0)
                {
                    rows.Append(string.Concat(number.ToString(), StringTable.NumberSeparator()));
                    if (!deposit.IsField06Null())
                        rows.Append(deposit.Description);
                    // The decimal remainder is converted to double so it can be formatted with the
                    // amount format string.
                    rows.Append(string.Concat(StringTable.AmountPrefix(), string.Format(StringTable.AmountFormat(), Convert.ToDouble(rest)), StringTable.AmountSuffix()));
                    rows.Append(StringTable.CachedString745());
                    number++;
                }
            }
            report.Append(rows.ToString());
            return report.ToString();
        }

        public string BuildLimitNote()
        {
            StringBuilder note = new StringBuilder();
            double transferred = GetTransferredAmount();
            // This is the same threshold BuildLimitWarning uses. For example, 30000 transferred
            // gives an excess of 5000, which is inserted between the limit-exceeded prefix and
            // suffix.
            double limit = 25000d;
            if (transferred <= limit)
            {
                // At or below the limit the note is just a period, so it can close a sentence in
                // the surrounding text.
                note.Append(".");
            }
            else
            {
                double excess = transferred - limit;
                note.Append(StringTable.LimitExceededPrefix());
                note.Append(string.Format(StringTable.LimitExceededAmountFormat(), excess));
                note.Append(StringTable.LimitExceededSuffix());
            }
            return note.ToString();
        }

        private double GetTransferredAmount()
        {
            double result = 0;
            // The result stays 0 when there are no procedure rows, when DepositInfo is null or
            // empty, or when the deserialized TransferInFavorOfAU flag is false.
            if (Loans().Procedures.Rows.Count > 0)
            {
                var creditor = Loans().Procedures[0];
                if (!string.IsNullOrEmpty(creditor.DepositInfo))
                {
                    OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit infoAboutDeposit =
                        Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit>(creditor.DepositInfo);
                    if (infoAboutDeposit.TransferInFavorOfAU)
                        result = infoAboutDeposit.TransferredToDeposit;
                }
            }
            return result;
        }
    }
}
