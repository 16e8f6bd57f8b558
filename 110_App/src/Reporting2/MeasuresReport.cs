/*
 * Builds the text of a report listing measures taken in a procedure, from two sources: entries
 * deserialized from JSON stored on the procedure row, and entries derived from outgoing mail rows
 * together with their linked incoming rows. The constructor loads the debtor info and the
 * procedure row once. BuildReportText gathers both kinds of entry into Measures and then, by
 * ownership type, calls one of five section builders. Each builder puts StringTable fragments
 * between AppendMeasures groups; each group filters Measures by a kind string and numbers its
 * entries through FormatMeasure. Mail-derived entries carry the kind StringTable.bhx(), so they
 * appear in the last group of every section.
 */
namespace Reporting2
{
    using AmaCore;
    using App.Data4;
    using App.Resources;
    using AppointmentSync;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using PersonalPropertyReports;
    using Reports;
    using Newtonsoft.Json;
    using OBVEVO.Domain.Debtor.DebtorData;
    using OBVEVO.Domain.Declension;
    using OBVEVO.Domain.Procedures;
    using Slepov.Russian.Morpher;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Text.RegularExpressions;


    /// <summary>
    /// Each instance is tied to one procedure, debtor, related id and timestamp source given to the
    /// constructor; the report text comes only from BuildReportText or the public section builders.
    /// </summary>
    [ComVisible(true)]
    public class MeasuresReport
    {
        private Guid procedureId;
        private Guid debtorId;
        private Guid relatedId;
        private ITimestamped timestamp;
        private OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo debtorInfo;
        /// <summary>
        /// Holds entries of both origins in one list; BuildReportText fills it and every
        /// AppendMeasures call reads it, so the section builders see nothing until BuildReportText
        /// has run.
        /// </summary>
        private List<MeasureEntry> measures;
        private ManagerProcedureDataSet.ManagerProcedureRow procedureRow;
        private const string ClaimsOnInvalidTransactions = "Требования, предъявляемые в АС, о признании недействительности сделок";
        private const string RefusalOfTransactions = "Отказ от исполнения сделок должника";
        private const string OtherMeasures = "Иные меры";
        private Guid ProcedureId
        {
            get
            {
                return procedureId;
            }
            set
            {
                procedureId = value;
            }
        }
        private Guid DebtorId
        {
            get
            {
                return debtorId;
            }
            set
            {
                debtorId = value;
            }
        }
        private Guid RelatedId
        {
            get
            {
                return relatedId;
            }
            set
            {
                relatedId = value;
            }
        }
        private ITimestamped Timestamp
        {
            get
            {
                return timestamp;
            }
            set
            {
                timestamp = value;
            }
        }
        private OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo DebtorInfo
        {
            get
            {
                return debtorInfo;
            }
            set
            {
                debtorInfo = value;
            }
        }
        private List<MeasureEntry> Measures
        {
            get
            {
                return measures;
            }
            set
            {
                measures = value;
            }
        }
        private ManagerProcedureDataSet.ManagerProcedureRow ProcedureRow
        {
            get
            {
                return procedureRow;
            }
            set
            {
                procedureRow = value;
            }
        }
        /// <summary>
        /// Debtor info and the procedure row are loaded here, before any report call, so the
        /// section builders can read ProcedureRow and mail entries can use DebtorInfo without
        /// further lookups.
        /// </summary>
        public MeasuresReport(Guid procedureId, Guid debtorId, Guid relatedId, ITimestamped timestamp)
        {
            Measures = new List<MeasureEntry>();
            ProcedureId = procedureId;
            DebtorId = debtorId;
            RelatedId = relatedId;
            Timestamp = timestamp;
            DebtorInfo = DebtorRepository.GetDebtorFullInfo(DebtorId);
            // Indexing row 0 requires the lookup to return at least one row for ProcedureId,
            // otherwise construction fails.
            ProcedureRow = ProcedureService.LoadByIdentifier(ProcedureId).A[0];
        }
        /// <summary>
        /// Collects measure entries, then returns the section chosen by _type; an ownership type
        /// not listed in the switch returns an empty string.
        /// </summary>
        public string BuildReportText(RecordHelper.OwnershipType2 _type)
        {
            string str = string.Empty;
            // The procedure data is loaded again here rather than read from ProcedureRow, and only
            // its TextValue18 column is used from it.
            ManagerProcedureDataSet procedureData = ProcedureService.LoadByIdentifier(ProcedureId);
            List<MeasureInfo> measureInfos = new List<MeasureInfo>();
            // TextValue18 is read only when A.au is positive; otherwise the JSON step is skipped
            // and Measures keeps its current contents.
            if (procedureData.A.au > 0)
            {
                measureInfos = JsonConvert.DeserializeObject<List<MeasureInfo>>(procedureData.A[0].TextValue18);
                if (measureInfos != null)
                {
                    // When the JSON gives a list, Measures is replaced by it, so the mail entries
                    // added below always come after the JSON entries.
                    Measures = measureInfos.Select(info => new MeasureEntry(info)).ToList();
                }
            }
            // Picks DateValue13 as the date passed to the mail lookup, falling back to DateValue1
            // when Column36 is null.
            DateTime date = ProcedureRow.IsColumn36Null() ? ProcedureRow.DateValue1 : ProcedureRow.DateValue13;
            // The mail lookup gets the chosen date and the current value of the Timestamp source,
            // with the flag set to true.
            List<MailOutDataSet.MailOutRow> mailRows = RecordRepository3.LoadByDateRangeFlagged(ProcedureId, date, Timestamp.GetTimestamp(), true).MailOutTable.ToList();
            // The incoming rows are fetched once and shared by every mail entry; each entry
            // filters them for its own replies.
            List<IncomingMailDataSet.IncomingMailRow> incomingRows = DocumentRepository.GetDocumentsByStatus(ProcedureId, true).A.ToList();
            // Builds one entry per mail row and adds them after the JSON entries.
            Measures.AddRange(mailRows.Select(row => new MeasureEntry(row, DebtorInfo, incomingRows)));
            switch (_type)
            {
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    str = BuildGeneralSection();
                    break;
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    str = BuildSummarySection();
                    break;
                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    str = BuildRefusalSection();
                    break;
                case RecordHelper.OwnershipType2.E:
                    str = BuildComprehensiveSection();
                    break;
                case RecordHelper.OwnershipType2.e:
                    str = BuildShortSection();
                    break;
            }
            return str;
        }
        /// <summary>
        /// Unlike the other builders it does not begin with StringTable.brn(), and it has three
        /// measure groups.
        /// </summary>
        private string BuildShortSection()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.Ccf());
            stringBuilder.Append(StringTable.CcG());
            stringBuilder.Append(StringTable.Ccg());
            AppendMeasures(stringBuilder, StringTable.aER());
            stringBuilder.Append(StringTable.CcH());
            AppendMeasures(stringBuilder, StringTable.Cch());
            stringBuilder.Append(StringTable.CcI());
            AppendMeasures(stringBuilder, StringTable.bhx());
            stringBuilder.Append(StringTable.BoZ());
            return stringBuilder.ToString();
        }
        /// <summary>
        /// Lays out six measure groups in a fixed order, each preceded by its own heading fragment
        /// and closed by StringTable.BoZ().
        /// </summary>
        public string BuildComprehensiveSection()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.brn());
            stringBuilder.Append(StringTable.Cci());
            stringBuilder.Append(StringTable.CcJ());
            AppendMeasures(stringBuilder, StringTable.Ccj());
            stringBuilder.Append(StringTable.CcK());
            AppendMeasures(stringBuilder, StringTable.aER());
            stringBuilder.Append(StringTable.Cck());
            AppendMeasures(stringBuilder, StringTable.CcL());
            stringBuilder.Append(StringTable.Ccl());
            AppendMeasures(stringBuilder, StringTable.CcM());
            stringBuilder.Append(StringTable.Ccm());
            AppendMeasures(stringBuilder, StringTable.CcN());
            stringBuilder.Append(StringTable.Ccn());
            AppendMeasures(stringBuilder, StringTable.bhx());
            stringBuilder.Append(StringTable.BoZ());
            return stringBuilder.ToString();
        }
        private string BuildGeneralSection()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.brn());
            stringBuilder.Append(StringTable.CcG());
            stringBuilder.Append(StringTable.CcO());
            AppendMeasures(stringBuilder, StringTable.aER());
            stringBuilder.Append(StringTable.Cco());
            AppendMeasures(stringBuilder, StringTable.CcP());
            stringBuilder.Append(StringTable.Ccp());
            AppendMeasures(stringBuilder, StringTable.CcQ());
            stringBuilder.Append(StringTable.Ccn());
            AppendMeasures(stringBuilder, StringTable.bhx());
            stringBuilder.Append(StringTable.BoZ());
            return stringBuilder.ToString();
        }
        public string BuildSummarySection()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.brn());
            stringBuilder.Append(StringTable.Ccq());
            stringBuilder.Append(StringTable.CcR());
            AppendMeasures(stringBuilder, StringTable.Ccr());
            stringBuilder.Append(StringTable.CcS());
            AppendMeasures(stringBuilder, StringTable.aER());
            stringBuilder.Append(StringTable.Ccs());
            AppendMeasures(stringBuilder, StringTable.CcT());
            stringBuilder.Append(StringTable.Cct());
            AppendMeasures(stringBuilder, StringTable.CcU());
            stringBuilder.Append(StringTable.Ccu());
            AppendMeasures(stringBuilder, StringTable.bhx());
            stringBuilder.Append(StringTable.BoZ());
            return stringBuilder.ToString();
        }
        /// <summary>
        /// Unlike the other builders, this one fills a format placeholder in its heading with text
        /// from the procedure row.
        /// </summary>
        public string BuildRefusalSection()
        {
            StringBuilder stringBuilder = new StringBuilder();
            // The string[] is held as object[] so it is passed straight through as the format
            // arguments; storing a non-string element in it would throw
            // ArrayTypeMismatchException.
            object[] args = new string[1];
            // Defaults to StringTable.btn() and switches to TextValue13 when Column30 is not null.
            string str = StringTable.btn();
            if (!ProcedureRow.IsColumn30Null())
            {
                str = ProcedureRow.TextValue13;
            }
            args[0] = str;
            stringBuilder.Append(StringTable.brn());
            stringBuilder.Append(string.Format(StringTable.CcV(), args));
            stringBuilder.Append(StringTable.Ccv());
            stringBuilder.Append(StringTable.CcW());
            stringBuilder.Append(StringTable.Ccw());
            stringBuilder.Append(StringTable.CcX());
            stringBuilder.Append(StringTable.Ccx());
            stringBuilder.Append(StringTable.CcY());
            AppendMeasures(stringBuilder, StringTable.aER());
            stringBuilder.Append(StringTable.Ccy());
            AppendMeasures(stringBuilder, StringTable.CcN());
            stringBuilder.Append(StringTable.CcZ());
            stringBuilder.Append(StringTable.Ccn());
            AppendMeasures(stringBuilder, StringTable.bhx());
            stringBuilder.Append(StringTable.BoZ());
            return stringBuilder.ToString();
        }
        /// <summary>
        /// Appends every entry whose kind equals measureKind, numbered from 1 within this group
        /// only, so each group in a section starts again at 1.
        /// </summary>
        private void AppendMeasures(StringBuilder stringBuilder_0, string measureKind)
        {
            int num = 0;
            // CompareString with textCompare false compares strings binary and case-sensitively;
            // Visual Basic string comparison treats null as equal to an empty string.
            List<MeasureEntry> source = Measures.Where(entry => Microsoft.VisualBasic.CompilerServices.Operators.CompareString(entry.GetMeasureKind(), measureKind, false) == 0).ToList();
            if (source.Count > 0)
            {
                // Dated entries come first, in ascending date order. For example, entries dated 5
                // March and 2 January plus one undated entry are numbered 1 for 2 January, 2 for 5
                // March and 3 for the undated one.
                foreach (MeasureEntry entry in source.Where(item => item.GetMeasureDate().HasValue).OrderBy(item => item.GetMeasureDate()).ToList())
                {
                    ++num;
                    stringBuilder_0.Append(FormatMeasure(entry, num));
                }
                // Undated entries follow in the order they hold in Measures, and num keeps
                // counting on from the dated ones.
                foreach (MeasureEntry entry in source.Where(item => !item.GetMeasureDate().HasValue).ToList())
                {
                    ++num;
                    stringBuilder_0.Append(FormatMeasure(entry, num));
                }
            }
            else
            {
                // An empty group still gets placeholder text, so every heading in a section is
                // followed by something.
                stringBuilder_0.Append(StringTable.Ccz());
            }
        }
        /// <summary>
        /// Builds the text for one numbered entry: the measure line, in a dated or undated format,
        /// followed by the result text or a fixed fallback.
        /// </summary>
        private string FormatMeasure(MeasureEntry entry, int int_1)
        {
            StringBuilder stringBuilder_0 = new StringBuilder();
            stringBuilder_0.Append(StringTable.CDA());
            // The text is escaped first and one StringTable sequence is then replaced in the
            // escaped text; the result text goes through the same two steps below.
            string measure = XmlHelper.EscapeText(entry.GetMeasure());
            measure = measure.Replace(StringTable.CachedString745(), StringTable.Vj());
            if (!entry.GetMeasureDate().HasValue)
            {
                // For undated entries the first character is lowercased, because the text is
                // placed after the number with no date before it. "Sent request" becomes "sent
                // request", while a one-character text is left as it is.
                if (measure.Length > 1)
                {
                    measure = measure.Substring(0, 1).ToLower() + measure.Substring(1, measure.Length - 1);
                }
                stringBuilder_0.AppendFormat(StringTable.CDa(), int_1, measure);
            }
            else
            {
                // Dated entries pass the number, the date as a short date string and the measure
                // text, in that order, to the CDB format.
                stringBuilder_0.AppendFormat(StringTable.CDB(), int_1, entry.GetMeasureDate().Value.ToShortDateString(), measure);
            }
            // Mail entries whose linked rows produce no text end up here with an empty result, as
            // do JSON entries whose result is missing.
            if (string.IsNullOrEmpty(entry.GetResult()))
            {
                stringBuilder_0.Append(StringTable.CDb());
            }
            else
            {
                string string_0 = string.Format(StringTable.CDC(), XmlHelper.EscapeText(entry.GetResult()));
                string_0 = string_0.Replace(StringTable.CachedString745(), StringTable.Vj());
                stringBuilder_0.Append(string_0);
            }
            return stringBuilder_0.ToString();
        }
        /// <summary>
        /// Holds one report line: an optional date, the kind string that picks its group, the
        /// measure text and the result text.
        /// </summary>
        private class MeasureEntry
        {
            private DateTime? measureDate;
            private string measureKind;
            private string measure;
            private string result;
            public DateTime? GetMeasureDate()
            {
                return measureDate;
            }
            public void SetMeasureDate(DateTime? value)
            {
                measureDate = value;
            }
            public string GetMeasureKind()
            {
                return measureKind;
            }
            public void SetMeasureKind(string value)
            {
                measureKind = value;
            }
            public string GetMeasure()
            {
                return measure;
            }
            public void SetMeasure(string value)
            {
                measure = value;
            }
            public string GetResult()
            {
                return result;
            }
            public void SetResult(string value)
            {
                result = value;
            }
            /// <summary>
            /// Copies the four JSON fields as they are; a missing date leaves the entry undated, so
            /// AppendMeasures places it after the dated ones.
            /// </summary>
            public MeasureEntry(MeasureInfo info)
            {
                SetMeasureDate(info.ДатаПринятойМеры);
                SetMeasureKind(info.ВидМеры);
                SetMeasure(info.ПринятаяМера);
                SetResult(info.Результат);
            }
            /// <summary>
            /// Turns a mail row into an entry. The date is CreatedOn, or none when that column is
            /// null, and the kind is always StringTable.bhx().
            /// </summary>
            public MeasureEntry(MailOutDataSet.MailOutRow mailRow, OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo int_0, List<IncomingMailDataSet.IncomingMailRow> list_0)
            {
                if (mailRow.IsCreatedOnNull())
                {
                    SetMeasureDate(new DateTime?());
                }
                else
                {
                    SetMeasureDate(new DateTime?(mailRow.CreatedOn));
                }
                SetMeasureKind(StringTable.bhx());
                SetMeasure(string.Empty);
                // ErrorText takes precedence over Sender as the measure text when it is present
                // and not just whitespace.
                if (mailRow.IsErrorTextNull() || string.IsNullOrWhiteSpace(mailRow.ErrorText))
                {
                    SetMeasure(mailRow.Sender);
                }
                else
                {
                    SetMeasure(mailRow.ErrorText);
                }
                SetResult(BuildResultText(mailRow, int_0, list_0));
            }
            private string BuildResultText(MailOutDataSet.MailOutRow mailRow, OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo debtorFullInfo_0, List<IncomingMailDataSet.IncomingMailRow> list_0)
            {
                StringBuilder stringBuilder = new StringBuilder();
                // Keeps only the incoming rows whose W() is false and whose f equals this mail
                // row's Id.
                List<IncomingMailDataSet.IncomingMailRow> list = list_0.Where(item => !item.W() && item.f == mailRow.Id).ToList();
                using (List<IncomingMailDataSet.IncomingMailRow>.Enumerator enumerator = list.GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        IncomingMailDataSet.IncomingMailRow reply = enumerator.Current;
                        if (reply.I)
                        {
                            string ФИОДолжникаДляВставки;
                            // Picks the name placed into the reply text. A null Category uses
                            // reply.b declined to the genitive. A Category of 13 uses the debtor's
                            // genitive full name, and 11 uses the short name. Any other value
                            // falls back to declining reply.b.
                            if (mailRow.IsCategoryNull())
                            {
                                ФИОДолжникаДляВставки = TextUtils.DeclinePhrase(reply.b, Padezh.Genitive);
                            }
                            else if (Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(mailRow.Category) == 13d)
                            {
                                ФИОДолжникаДляВставки = debtorFullInfo_0.FullNameGenetive;
                            }
                            else if (Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(mailRow.Category) == 11d)
                            {
                                ФИОДолжникаДляВставки = debtorFullInfo_0.ShortName;
                                if (!string.IsNullOrEmpty(debtorFullInfo_0.DirectorFullName))
                                {
                                    // Adds the director's name in the genitive after the short
                                    // name. The gender flag passed to the formatter is true when
                                    // the morpher analysis gives a non-zero РодЧисло.
                                    ФИОДолжникаДляВставки += StringTable.LocalText487() + TitleDeclensionFormatter.A(debtorFullInfo_0.DirectorFullName, Padezh.Genitive, new Склонятель().Проанализировать(debtorFullInfo_0.DirectorFullName, new Признак[0]).РодЧисло != 0);
                                }
                            }
                            else
                            {
                                ФИОДолжникаДляВставки = TextUtils.DeclinePhrase(reply.b, Padezh.Genitive);
                            }
                            // When R() is true, the reply's own text i is used if it is non-empty
                            // and aC() is false; otherwise the dZA template is filled with the
                            // chosen name.
                            if (reply.R())
                            {
                                if (reply.aC() || string.IsNullOrEmpty(reply.i))
                                {
                                    object[] args = new string[1];
                                    args[0] = ФИОДолжникаДляВставки;
                                    object[] objArray = args;
                                    stringBuilder.AppendFormat(StringTable.dZA(), objArray);
                                }
                                else
                                {
                                    stringBuilder.Append(XmlHelper.EscapeText(reply.i).Trim());
                                    continue;
                                }
                            }
                            else if (reply.aC())
                            {
                                // When R() is false and aC() is true, the dZa template gets the
                                // reply date D as a short date string and the chosen name.
                                string format = StringTable.dZa();
                                object[] args = new object[2]
                                {
                          reply.D.ToShortDateString(),
                          ФИОДолжникаДляВставки
                                };
                                stringBuilder.AppendFormat(format, args);
                            }
                            else
                            {
                                string itrowfit;
                                // Texts longer than one character are checked against the bhT
                                // pattern and escaped; shorter ones are only escaped.
                                if (reply.i.Length > 1)
                                {
                                    Regex regex = new Regex(StringTable.bhT());
                                    string string_0 = XmlHelper.EscapeText(reply.i);
                                    // The match is tested on the raw text, but the replacement
                                    // with StringTable.ao() is applied to the escaped copy and
                                    // then trimmed.
                                    if (regex.Match(reply.i).Success)
                                        string_0 = regex.Replace(string_0, StringTable.ao()).Trim();
                                    itrowfit = string_0;
                                }
                                else
                                {
                                    itrowfit = XmlHelper.EscapeText(reply.i);
                                }
                                // The bI template receives the reply date D and the trimmed text.
                                stringBuilder.AppendFormat(StringTable.bI(), reply.D.ToShortDateString(), itrowfit.Trim());
                            }
                        }
                    }
                    // Returns an empty string when no linked row adds text, which makes
                    // FormatMeasure use its fallback.
                    return stringBuilder.ToString();
                }
            }
        }

    }
}
