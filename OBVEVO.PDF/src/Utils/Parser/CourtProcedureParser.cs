using System;
using System.Globalization;
using System.Text.RegularExpressions;
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;

namespace OBVEVO.PDF.Utils.Parser
{
    /// <summary>
    /// Reads an arbitration court's decision (the text PdfHelper.OpenPDF gives) for the fields of a new procedure:
    /// case number, court, judge, dates, the next hearing, the manager's fee, the procedure introduced and the debtor.
    /// A field that the text does not hold stays null.
    /// </summary>
    public class CourtProcedureParser
    {
        private const string Date = @"(\d{1,2})\s*(января|февраля|марта|апреля|мая|июня|июля|августа|сентября|октября|ноября|декабря)\s*(\d{4})|(\d{2})\.(\d{2})\.(\d{4})";
        private static readonly string[] Months = { "января", "февраля", "марта", "апреля", "мая", "июня", "июля", "августа", "сентября", "октября", "ноября", "декабря" };
        private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;

        private readonly string text;

        public CourtProcedureParser(string documentText)
        {
            // Line breaks of the PDF's layout carry no meaning here: the text is read as one line.
            text = Regex.Replace(documentText ?? string.Empty, @"\s+", " ");
        }

        /// <summary>
        /// Parses the decision. Where the text names several parties with an INN, the debtor is the one whose INN
        /// is debtorInn; with an empty debtorInn, the party the decision declares bankrupt.
        /// </summary>
        public CourtProcedureInfo ParseCourtDocument(string debtorInn)
        {
            CourtProcedureInfo info = new CourtProcedureInfo();
            info.OrderNumber = Find(@"Дело\s*№\s*([АA]\s?\d{1,3}-\d+/\d{2,4}[^\s,]*)");
            info.CourtName = FindCourtName();
            info.JudgeName = Find(@"в составе\s+(?:председательствующего\s+)?судьи\s+([А-ЯЁ][а-яё\-]+\s+[А-ЯЁ]\.\s?[А-ЯЁ]\.)");
            info.DateResolution = ToDate(Regex.Match(text, @"Резолютивная часть[^.]*?объявлена\s+(?:" + Date + ")", Options));
            info.OrderDate = FindOrderDate();
            Match session = Regex.Match(text, @"по существу[^.]*?(?:на|в)\s+(?:" + Date + @")\s*(?:г\.|года)?\s*(?:на|в)?\s*(\d{1,2})?\s*(?:час\.?|ч\.|:)?\s*(\d{2})?", Options);
            if (session.Success)
            {
                info.NextSessionDate = ToDate(session);
                if (session.Groups[7].Success && session.Groups[8].Success)
                {
                    info.NextSessionTimeHours = session.Groups[7].Value;
                    info.NextSessionTimeMinutes = session.Groups[8].Value;
                }
            }
            string cost = Find(@"вознаграждени\S*[^.]*?в размере\s+(\d[\d ]*(?:[.,]\d{1,2})?)\s*(?:руб|₽)");
            info.Cost = cost == null ? null : cost.Replace(" ", string.Empty);
            info.ProcedureType = FindProcedureType();
            info.Debtor = ParseDebtor(debtorInn);
            return info;
        }

        /// <summary>
        /// The court as the decision's first sentence names it: "Арбитражный суд города Москвы в составе судьи …".
        /// </summary>
        private string FindCourtName()
        {
            int panel = text.IndexOf(" в составе", StringComparison.OrdinalIgnoreCase);
            if (panel < 0)
                return null;
            int court = text.LastIndexOf("Арбитражный суд", panel, StringComparison.OrdinalIgnoreCase);
            return court < 0 ? null : text.Substring(court, panel - court).Trim();
        }

        private string Find(string pattern)
        {
            Match match = Regex.Match(text, pattern, Options);
            return match.Success ? match.Groups[1].Value.Trim() : null;
        }

        /// <summary>
        /// The decision's own date: the first date of the text that is not the one its operative part was announced on.
        /// </summary>
        private string FindOrderDate()
        {
            foreach (Match match in Regex.Matches(text, Date, Options))
            {
                string before = text.Substring(Math.Max(0, match.Index - 12), Math.Min(12, match.Index));
                if (before.IndexOf("объявлена", StringComparison.OrdinalIgnoreCase) < 0)
                {
                    return ToDate(match);
                }
            }
            return null;
        }

        /// <summary>"15 марта 2021" and "15.03.2021" both give "15.03.2021"; the date groups are the first six of the match.</summary>
        private static string ToDate(Match match)
        {
            if (!match.Success)
                return null;
            if (match.Groups[1].Success)
            {
                int month = Array.IndexOf(Months, match.Groups[2].Value.ToLower(CultureInfo.InvariantCulture)) + 1;
                return string.Format("{0:00}.{1:00}.{2}", int.Parse(match.Groups[1].Value), month, match.Groups[3].Value);
            }
            return string.Format("{0}.{1}.{2}", match.Groups[4].Value, match.Groups[5].Value, match.Groups[6].Value);
        }

        /// <summary>
        /// The procedure the operative part (after "ОПРЕДЕЛИЛ:" or "РЕШИЛ:") introduces: the one named first there.
        /// </summary>
        private Guid FindProcedureType()
        {
            Match operative = Regex.Match(text, @"(?:ОПРЕДЕЛИЛ|РЕШИЛ|ПОСТАНОВИЛ)\s*:(.*)", RegexOptions.CultureInvariant);
            string part = operative.Success ? operative.Groups[1].Value : text;
            Tuple<string, DBCommon.ManagerProcedureType>[] kinds =
            {
                Tuple.Create(@"реструктуризаци\S* долгов", DBCommon.ManagerProcedureType.DebtRestructuring),
                Tuple.Create(@"реализаци\S* имущества", DBCommon.ManagerProcedureType.PropertyRealization),
                Tuple.Create(@"умершего", DBCommon.ManagerProcedureType.DeceasedDebtor),
                Tuple.Create(@"отсутствующ", DBCommon.ManagerProcedureType.AbsentDebtorNew),
                Tuple.Create(@"наблюдени", DBCommon.ManagerProcedureType.ObservationNew),
                Tuple.Create(@"внешне\S* управлени", DBCommon.ManagerProcedureType.ExternalManagementNew),
                Tuple.Create(@"конкурсно\S* производств", DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
            };
            int first = int.MaxValue;
            Guid result = Guid.Empty;
            foreach (Tuple<string, DBCommon.ManagerProcedureType> kind in kinds)
            {
                Match match = Regex.Match(part, kind.Item1, Options);
                if (match.Success && match.Index < first)
                {
                    first = match.Index;
                    result = DBCommon.GetGuid(kind.Item2);
                }
            }
            return result;
        }

        /// <summary>
        /// The debtor: the name before a bracket holding an INN, after "банкротом" ("о признании несостоятельным
        /// (банкротом) ООО «Ромашка» (ИНН …, ОГРН …)"). A 12-digit INN is a person's.
        /// </summary>
        private CourtDebtorInfo ParseDebtor(string debtorInn)
        {
            CourtDebtorInfo debtor = new CourtDebtorInfo();
            Match chosen = null;
            foreach (Match match in Regex.Matches(text, @"банкротом\)?\s+(?<name>[^()]+?)\s*\((?<details>[^()]*?ИНН[^()]*)\)", Options))
            {
                if (chosen == null || (!string.IsNullOrEmpty(debtorInn) && match.Groups["details"].Value.Contains(debtorInn)))
                {
                    chosen = match;
                }
            }
            string details = chosen != null ? chosen.Groups["details"].Value : text;
            if (!string.IsNullOrEmpty(debtorInn) && chosen == null && text.Contains(debtorInn))
            {
                debtor.Inn = debtorInn;
            }
            else
            {
                Match inn = Regex.Match(details, @"ИНН\s*:?\s*(\d{12}|\d{10})\b", Options);
                debtor.Inn = inn.Success ? inn.Groups[1].Value : null;
            }
            Match ogrn = Regex.Match(details, @"ОГРН(ИП)?\s*:?\s*(\d{15}|\d{13})\b", Options);
            if (ogrn.Success)
            {
                if (ogrn.Groups[1].Success)
                    debtor.Ogrnip = ogrn.Groups[2].Value;
                else
                    debtor.Ogrn = ogrn.Groups[2].Value;
            }
            Match snils = Regex.Match(details, @"СНИЛС\s*:?\s*(\d{3}-?\d{3}-?\d{3}[ -]?\d{2})", Options);
            if (snils.Success)
                debtor.Snils = snils.Groups[1].Value;
            debtor.IsPhysical = debtor.Inn != null && debtor.Inn.Length == 12;
            if (chosen != null)
            {
                string name = chosen.Groups["name"].Value.Trim();
                debtor.FullName = name;
                debtor.ShortName = name;
                string[] words = name.Split(' ');
                if (debtor.IsPhysical && words.Length == 3)
                {
                    debtor.LastName = words[0];
                    debtor.FirstName = words[1];
                    debtor.MiddleName = words[2];
                }
            }
            return debtor;
        }
    }
}
