using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace App.Efrsb.CreditorReport
{
    public class ProcedureMessageBuilder
    {
        /// <summary>
        /// Fill-in template for a handwritten date, with blanks for the day, the month and the
        /// final two digits of a year.
        /// </summary>
        public const string DatePlaceholder = "«__» _____ 20__ г.";
        /// <summary>
        /// Underscore runs of growing length, from ShortBlank up to XXLongBlank, for blanks of
        /// different widths in printed text.
        /// </summary>
        public const string ShortBlank = "__";
        public const string MediumBlank = "____";
        public const string LongBlank = "________";
        public const string XLongBlank = "____________";
        public const string XXLongBlank = "________________";

        private const string AttachSubsidiaryText = "Привлечь к субсидиарной ответственности";
        private const string RefuseSubsidiaryText = "Отказать в привлечении к субсидиарной ответственности";
        private const string PartialSubsidiaryText = "Требование о привлечении к субсидиарной ответственности удовлетворено частично";

        /// <summary>
        /// Joins four address parts, read by column name from the debtor row through
        /// GetRowValueText, in column order ach, acI, aci, acJ. The first, second and fourth parts
        /// fall back to the anr text when empty. The third falls back to an empty string so that
        /// the entry lookup below can decide its value before JoinWithSeparators receives all four.
        /// </summary>
        private static string BuildDebtorAddress(global::DataSync.DebtorTable.DebtorRow debtor)
        {
            string firstPart = global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.ach(), global::App.Resources.StringTable.anr());

            string secondPart = global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.acI(), global::App.Resources.StringTable.anr());

            string thirdPart = global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.aci(), string.Empty);

            string fourthPart = global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.acJ(), global::App.Resources.StringTable.anr());

            // An empty third part stays empty only when EntryLookup finds an entry for this debtor
            // whose subtitle passes MatchesPattern. With no entry, or with a subtitle that does
            // not match, it becomes anr like the other parts. Example: a debtor with no aci value
            // and no entry gets anr in the third slot.
            if (string.IsNullOrEmpty(thirdPart))
            {
                global::App.Data4.Record entry = global::Reporting.EntryLookup.FindByItem(debtor, true);
                if (entry == null || !global::Reporting.EntryLookup.MatchesPattern(entry.GetSubtitle()))
                {
                    thirdPart = global::App.Resources.StringTable.anr();
                }
            }
            return global::AmaCore.TextUtils.JoinWithSeparators(firstPart, secondPart, thirdPart, fourthPart);
        }
        /// <summary>
        /// Picks one display string for a manager. A non-null, non-empty Column25 wins outright.
        /// Otherwise Column29 selects a name built from four columns with JoinMode.Standard: 0
        /// joins Column07, Column06, Column08 and Column09, and 1 joins Column22, Column21,
        /// Column23 and Column24. For any other Column29 value the method returns Column25 if it is
        /// not null, which at that point can only be an empty string, and an empty string
        /// otherwise. BuildManagerNotice treats an empty result as nothing to show.
        /// </summary>
        private static string GetManagerDisplayName(global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
        {
            if (!manager.IsColumn25Null() && !string.IsNullOrEmpty(manager.Column25))
            {
                return manager.Column25;
            }

            switch (manager.Column29)
            {
                case 0:
                    return global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Standard);
                case 1:
                    return global::AmaCore.TextUtils.JoinParts(manager.Column22, manager.Column21, manager.Column23, manager.Column24, global::AmaCore.TextUtils.JoinMode.Standard);
            }

            if (!manager.IsColumn25Null())
            {
                return manager.Column25;
            }

            return string.Empty;
        }
        /// <summary>
        /// Returns the latest CourtDocDate in a JSON array of ProcedureContinueInfo entries as a
        /// short date in the current culture, or an empty string. All of the following end in the
        /// empty string: empty or null input, JSON that fails to parse, a JSON null (the LINQ calls
        /// then throw on a null source), and a list with no dated entry. This holds because every
        /// exception is caught and only a dated entry yields text. BuildExtensionMessage uses the
        /// result to choose between its two wordings.
        /// </summary>
        public static string GetLastCourtDocDate(string json)
        {
            try
            {
                if (string.IsNullOrEmpty(json))
                {
                    return string.Empty;
                }

                IEnumerable<global::OBVEVO.Domain.Procedures.ProcedureContinueInfo> infos = Newtonsoft.Json.JsonConvert.DeserializeObject<IEnumerable<global::OBVEVO.Domain.Procedures.ProcedureContinueInfo>>(json);

                IEnumerable<global::OBVEVO.Domain.Procedures.ProcedureContinueInfo> undated = infos.

                        Where((global::OBVEVO.Domain.Procedures.ProcedureContinueInfo info) =>

                    !info.CourtDocDate.HasValue);


                // Dated entries come first, newest first, and the undated ones are concatenated
                // after them, so FirstOrDefault yields the newest dated entry whenever one exists.
                // Example: an earlier date, a later date and one undated entry give the
                // later-dated entry. A list of only undated entries gives an undated one, which
                // the HasValue check below turns into an empty string, and an empty list gives
                // null.
                global::OBVEVO.Domain.Procedures.ProcedureContinueInfo last = infos.

                        Where((global::OBVEVO.Domain.Procedures.ProcedureContinueInfo info) =>

                    info.CourtDocDate.HasValue).

                    OrderByDescending((global::OBVEVO.Domain.Procedures.ProcedureContinueInfo info) =>

                    info.CourtDocDate).

                    Concat(undated).FirstOrDefault();


                if (last != null)
                {
                    if (last.CourtDocDate.HasValue)
                    {
                        return last.CourtDocDate.Value.ToShortDateString();
                    }
                }
            }
            catch
            {

            }
            return string.Empty;
        }
        /// <summary>
        /// Declines the text to the genitive through DeclinePhrase when the UseProxyCredentials
        /// value of the object returned by AppConfig.k() is true, and returns it unchanged
        /// otherwise. BuildCreditorNotice routes its court name through here, so that setting alone
        /// decides the case form of the court in that notice.
        /// </summary>
        private static string DeclineIfEnabled(string text)
        {
            if (global::AmaCore.AppConfig.k().UseProxyCredentials)
            {
                return global::AmaCore.TextUtils.DeclinePhrase(text, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            return text;
        }
        /// <summary>
        /// Builds the debtor half of the header that BuildMessage merges with the manager half.
        /// GetKindForDocument gives the OwnershipType2 kind, which decides three strings. stageText
        /// is set for every kind. prefixText is set only for Secondary, Primary, b and d.
        /// suffixText keeps the d resource unless the kind is A, B, C, D or E. After the court line
        /// and the line with procedure.f, kinds E, e and F get a block built around a formatted
        /// person name; all other kinds get a block built from debtor.B and BuildDebtorAddress.
        /// </summary>
        private static string BuildDebtorSection(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::CreditorRegistry.BankContactCollection.ContactRow court)
        {
            StringBuilder text = new StringBuilder();
            string suffixText = global::App.Resources.StringTable.d();
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.FoundationTextBuilder.GetKindForDocument(procedure);
            string prefixText = string.Empty; string stageText = string.Empty;
            // Paired kinds share wording. Secondary/Primary and b/d both use anS as stage text and
            // differ only in prefixText (anU versus anu). A/C and B/D share the anX suffix but
            // differ in stage text (anV versus anx), and E has its own stage text anz. F and any
            // kind not named here take the stage text that DescribeElrolorStatus computes from the
            // procedure and the debtor.
            switch (kind)
            {
                case global::App.Data4.RecordHelper.OwnershipType2.Secondary:
                case global::App.Data4.RecordHelper.OwnershipType2.Primary:
                    {
                        stageText = global::App.Resources.StringTable.anS(); prefixText = global::App.Resources.StringTable.anU(); break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.b:
                case global::App.Data4.RecordHelper.OwnershipType2.d:
                    {
                        stageText = global::App.Resources.StringTable.anS(); prefixText = global::App.Resources.StringTable.anu(); break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.A:
                case global::App.Data4.RecordHelper.OwnershipType2.C:
                    {
                        stageText = global::App.Resources.StringTable.anV(); suffixText = global::App.Resources.StringTable.anX(); break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.B:
                case global::App.Data4.RecordHelper.OwnershipType2.D:
                    {
                        stageText = global::App.Resources.StringTable.anx(); suffixText = global::App.Resources.StringTable.anX(); break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.E:
                    {
                        stageText = global::App.Resources.StringTable.anz(); suffixText = global::App.Resources.StringTable.anX(); break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.e:
                    {
                        // For kind e the stage text is aOD when debtor.Y is true and aOc
                        // otherwise.
                        if (debtor.Y) { stageText = global::App.Resources.StringTable.aOD(); }
                        else
                        {
                            stageText = global::App.Resources.StringTable.aOc();
                        }

                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.F:
                    { stageText = global::DataSync.ProcedureService.DescribeElrolorStatus(procedure, debtor); break; }
                // Kind F and any kind not listed above get the stage text from DescribeElrolorStatus.
                default:
                    { stageText = global::DataSync.ProcedureService.DescribeElrolorStatus(procedure, debtor); break; }
            }
            // ShortValue1 is cast to VoteResult2 and passed to FormatCourtName together with the
            // court text, procedure.am and true; the court text is anr instead of court.b when
            // court.ad() returns true. BuildManagerSection makes the same call with ShortValue2,
            // procedure.aN and false, so the two sections can name the court differently. Bzn then
            // takes the court name and DateValue1 as a short date, or anr when procedure.Bj()
            // returns true.
            string courtName = global::App.Data4.FoundationInfoFactory.FormatCourtName((global::App.Data4.RecordHelper.VoteResult2)procedure.ShortValue1, court.ad() ? global::App.Resources.StringTable.anr() : court.b, procedure.am, true);
            text.AppendFormat(global::App.Resources.StringTable.Bzn(), courtName, procedure.Bj() ?
                global::App.Resources.StringTable.anr() : procedure.DateValue1.ToShortDateString());
            // The BzO line is optional: it appears only when Column36 is not null, and it then
            // shows DateValue13 as a short date.
            if (!procedure.IsColumn36Null())
            {
                text.AppendFormat(global::App.Resources.StringTable.BzO(), procedure.DateValue13.ToShortDateString());
            }

            // suffixText closes this line, so kinds A to E end it with anX while all other kinds
            // keep the d text set at the top.
            text.AppendFormat(global::App.Resources.StringTable.Bzo(), procedure.Bf() ?
                global::App.Resources.StringTable.anr() : procedure.f, suffixText);
            // Kinds E, e and F build a person name from w, X and x. Each part is replaced by an
            // empty string when its bg(), bh() or bi() check returns true.
            if (kind == global::App.Data4.RecordHelper.OwnershipType2.E || kind == global::App.Data4.RecordHelper.OwnershipType2.e ||
                kind == global::App.Data4.RecordHelper.OwnershipType2.F)
            {
                string personName = global::AmaCore.TextUtils.FormatPersonName(debtor.bg() ?
                    string.Empty : debtor.w, debtor.bh() ?
                    string.Empty : debtor.X, debtor.bi() ? string.Empty : debtor.x);

                string debtorName = string.Empty;
                // Kinds e and F use the formatted name as it is, with anr for an empty one. Kind E
                // instead uses the genitive form from DeclineFioInfo and GetDeclinedName, and
                // still uses anr when the formatted name is empty. The two ifs never both apply,
                // because a kind is either E or one of e and F.
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.e || kind == global::App.Data4.RecordHelper.OwnershipType2.F)
                {
                    debtorName = personName == string.Empty ? global::App.Resources.StringTable.anr() : personName;
                }

                if (kind == global::App.Data4.RecordHelper.OwnershipType2.E)
                {
                    if (string.IsNullOrEmpty(personName))
                    {
                        debtorName = global::App.Resources.StringTable.anr();
                    }
                    else
                    {
                        debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive);
                    }
                }

                // The address keeps the aOe text unless debtor.bk() returns false and debtor.y is
                // non-empty; in that case FormatSplitName reformats debtor.y.
                string addressText = global::App.Resources.StringTable.aOe();
                if (!debtor.bk())
                {
                    if (!string.IsNullOrEmpty(debtor.y))
                    {
                        addressText = global::DataSync.ProcedureService.FormatSplitName(debtor.y);
                    }
                }
                // The person block follows a fixed order: the name; the aOJ date (ab, or anr); the
                // aOj value (aC, or anr); for kind F only, the aOK date (ah, or anr); the address;
                // the aOL value (C, or anr); and an aOl line that appears only when D is present.
                text.Append(debtorName);
                text.AppendFormat(global::App.Resources.StringTable.aOJ(), debtor.bq() ?
                    global::App.Resources.StringTable.anr() : debtor.ab.ToShortDateString());
                text.AppendFormat(global::App.Resources.StringTable.aOj(), debtor.br() ?
                    global::App.Resources.StringTable.anr() : debtor.aC);
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.F)
                {
                    text.AppendFormat(global::App.Resources.StringTable.aOK(), debtor.Cc() ?
                        global::App.Resources.StringTable.anr() : debtor.ah.ToShortDateString());
                }

                text.AppendFormat(global::App.Resources.StringTable.aOk(), addressText);
                text.AppendFormat(global::App.Resources.StringTable.aOL(), debtor.ar() ?
                    global::App.Resources.StringTable.anr() : debtor.C);
                if (!debtor.at())
                {
                    if (!string.IsNullOrEmpty(debtor.D))
                    { text.AppendFormat(global::App.Resources.StringTable.aOl(), debtor.D); }
                }

                // The identity line uses one of two prefixes. When h, I, i and J are all empty it
                // is aOG followed by debtor.K alone. Otherwise it is aOg followed by those four
                // parts joined with JoinMode.Standard.
                string identityText = string.Empty;
                if (string.IsNullOrEmpty(debtor.h) &&
                    string.IsNullOrEmpty(debtor.I) &&
                    string.IsNullOrEmpty(debtor.i) &&
                    string.IsNullOrEmpty(debtor.J))
                {
                    identityText = global::App.Resources.StringTable.aOG() + debtor.K;
                }
                else
                {
                    identityText = global::App.Resources.StringTable.aOg() + global::AmaCore.TextUtils.JoinParts(debtor.h, debtor.I,
                        debtor.i, debtor.J, global::AmaCore.TextUtils.JoinMode.Standard);
                }
                // For kind F with debtor.aj true, the aOH text replaces whichever identity line
                // was built above.
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.F && debtor.aj)
                {
                    identityText = global::App.Resources.StringTable.aOH();
                }

                text.Append(identityText);
                // The RX line with names from FormatWithCount is added only when all three
                // conditions hold: debtor.bv() returns false, debtor.aE is non-empty, and the
                // formatter returns text. If any condition fails, the line is dropped entirely.
                if (!debtor.bv())
                {
                    if (!string.IsNullOrEmpty(debtor.aE))
                    {
                        string namesText = global::AppointmentSync.DebtorNameFormatter.FormatWithCount(debtor, true);
                        if (!string.IsNullOrEmpty(namesText))
                        { text.AppendFormat(global::App.Resources.StringTable.RX(), namesText); }
                    }
                }
                text.Append(global::App.Resources.StringTable.aB());
                // The stage text comes last: EnsureTrailingSuffix is applied to it, the Rw format
                // wraps it, and it follows the aB text.
                text.AppendFormat(global::App.Resources.StringTable.Rw(), global::AmaCore.TrailingSuffixHelper.EnsureTrailingSuffix(stageText));
            }
            else
            {
                // Kinds A, B, C, D and any kind not named in the switch reach this shorter block
                // with an empty prefixText, while Secondary, Primary, b and d bring their prefix.
                // The block holds debtor.B; BzP with D, or aOe when debtor.at() returns true; aOL
                // with C, or anr; the joined address from BuildDebtorAddress; and finally
                // prefixText and stageText together in BzQ.
                text.Append(debtor.B);
                text.AppendFormat(global::App.Resources.StringTable.BzP(), debtor.at() ?
                    global::App.Resources.StringTable.aOe() : debtor.D);
                text.AppendFormat(global::App.Resources.StringTable.aOL(), debtor.ar() ?
                    global::App.Resources.StringTable.anr() : debtor.C);
                text.AppendFormat(global::App.Resources.StringTable.Bzp(), BuildDebtorAddress(debtor));
                text.AppendFormat(global::App.Resources.StringTable.BzQ(), prefixText, stageText);
            }
            return text.ToString();
        }
        /// <summary>
        /// Builds the manager half of the header. The document text is the ablative form from
        /// GetDocumentText followed by Bzq. LocalText538 is added as well when manager.Column05 is
        /// false. Whether a court reference comes before this text depends on MatchesKindByIndex.
        /// </summary>
        private static string BuildManagerSection(
            global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings,
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::CreditorRegistry.BankContactCollection.ContactRow court,
            string managerText)
        {
            StringBuilder text = new StringBuilder();
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.FoundationTextBuilder.GetKindForDocument(procedure);
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure,
                global::OBVEVO.Domain.Declension.Padezh.Ablative, true, false, true);
            documentText = documentText + global::App.Resources.StringTable.Bzq();
            if (!manager.Column05)
            {
                documentText = documentText + global::App.Resources.StringTable.LocalText538();
            }

            // When MatchesKindByIndex accepts the procedure and its kind, the document text stands
            // alone. Otherwise it follows a court line with the DateValue3 date and procedure.f,
            // and it is lowercased with the current culture inside the Bzr format.
            if (global::App.Data4.FoundationInfoFactory.MatchesKindByIndex(procedure, kind))
            {
                text.Append(documentText);
            }
            else
            {
                string courtName = global::App.Data4.FoundationInfoFactory.FormatCourtName((global::App.Data4.RecordHelper.VoteResult2)procedure.ShortValue2,
                    court.ad() ? global::App.Resources.StringTable.anr() : court.b, procedure.aN, false);
                text.AppendFormat(global::App.Resources.StringTable.aOm(), courtName, procedure.DateValue3.ToShortDateString());
                // Like Column36 in the debtor section, Column37 gates an optional BzR line, here
                // showing DateValue14.
                if (!procedure.IsColumn37Null())
                {
                    text.AppendFormat(global::App.Resources.StringTable.BzR(), procedure.DateValue14.ToShortDateString());
                }

                text.AppendFormat(global::App.Resources.StringTable.Bzr(), procedure.f, documentText.ToLower());
            }
            // Both branches end the same way: BuildManagerDetails is wrapped in Rw and
            // BuildOrganizationDetails in BzS. The managerText that BuildMessage prepared reaches
            // the end of the details part.
            text.AppendFormat(global::App.Resources.StringTable.Rw(), BuildManagerDetails(settings, procedure, manager, managerText));
            text.AppendFormat(global::App.Resources.StringTable.BzS(), BuildOrganizationDetails(manager));
            return text.ToString();
        }
        /// <summary>
        /// Builds the manager's name, code and address lines plus optional contacts. The name comes
        /// from Column02, Column04 and Column03, each treated as empty when null, and becomes anr
        /// when the result is empty. Column30 is printed as it is, or anr when null. The address is
        /// aOe unless Column31 is non-null and non-empty, in which case FormatSplitName reformats
        /// it.
        /// </summary>
        private static string BuildManagerDetails(
            global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings,
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, string managerText)
        {
            StringBuilder text = new StringBuilder();
            string managerName = global::AmaCore.TextUtils.FormatPersonName(manager.IsColumn02Null() ?
                string.Empty : manager.Column02, manager.IsColumn04Null() ?
                string.Empty : manager.Column04, manager.IsColumn03Null() ? string.Empty : manager.Column03);

            if (string.IsNullOrEmpty(managerName))
            {
                managerName = global::App.Resources.StringTable.anr();
            }

            text.AppendFormat(global::App.Resources.StringTable.Bzs(), managerName);

            text.AppendFormat(global::App.Resources.StringTable.Bzf(),
                manager.IsColumn30Null() ? global::App.Resources.StringTable.anr() : manager.Column30);

            string addressText = global::App.Resources.StringTable.aOe();
            if (!manager.IsColumn31Null())
            {
                if (!string.IsNullOrEmpty(manager.Column31))
                {
                    addressText = global::DataSync.ProcedureService.FormatSplitName(manager.Column31);
                }
            }
            text.AppendFormat(global::App.Resources.StringTable.aOk(), addressText);
            // Each contact line is switched on by its own settings flag and added by
            // AppendSeparated in a fixed order: telephone, fax, mobile, e-mail. The ?. and == true
            // pattern means a null settings object adds none of them instead of throwing. The
            // e-mail part comes from ResolveSubject, which reads both the manager and the
            // procedure.
            if (settings?.ShowTelephoneAU == true)
            {
                TextExtensions.AppendSeparated(text, MessageTextFormatter.FormatFirstField(manager));
            }

            if (settings?.ShowFaxAU == true)
            {
                TextExtensions.AppendSeparated(text, MessageTextFormatter.FormatSecondField(manager));
            }

            if (settings?.ShowMobilePhoneAU == true)
            {
                TextExtensions.AppendSeparated(text, MessageTextFormatter.FormatThirdField(manager));
            }

            if (settings?.ShowEMailAU == true)
            {
                TextExtensions.AppendSeparated(text, MessageTextFormatter.ResolveSubject(manager, procedure));
            }

            // managerText is empty when BuildMessage was called with includeManager false, so the
            // aB closing text then follows the address or contacts directly.
            text.Append(managerText);
            text.Append(global::App.Resources.StringTable.aB());
            return text.ToString();
        }
        /// <summary>
        /// Builds the organization lines. BzT takes Column16 in the genitive through
        /// DebtorRepository2.A, or anr when Column16 is null or empty. Bzt takes Column20 and
        /// Column19, each replaced by anK when null, and Column18 as it stands. The fallback here
        /// is anK, not the anr used elsewhere.
        /// </summary>
        private static string BuildOrganizationDetails(global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
        {
            StringBuilder text = new StringBuilder();
            text.AppendFormat(global::App.Resources.StringTable.BzT(),

                manager.IsColumn16Null() || string.IsNullOrEmpty(manager.Column16) ?
                global::App.Resources.StringTable.anr() : global::DataAccess.DebtorRepository2.A(manager.Column16,
                global::OBVEVO.Domain.Declension.Padezh.Genitive));

            text.AppendFormat(global::App.Resources.StringTable.Bzt(),
                manager.IsColumn20Null() ? global::App.Resources.StringTable.anK() : manager.Column20,
                manager.IsColumn19Null() ? global::App.Resources.StringTable.anK() : manager.Column19, manager.Column18);
            return text.ToString();
        }
        /// <summary>
        /// Loads the procedure, debtor and manager rows by id and hands them to BuildMessage. Each
        /// lookup takes the first row of its result, or null if there is none. BuildMessage reads
        /// procedure.IdentifierValue2 at once, so the procedure id must resolve.
        /// BuildDeveloperMessage reaches the header through this method.
        /// </summary>
        public static string BuildMessageById(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, Guid procedureId, Guid debtorId, Guid managerId, bool includeManager = true)
        {
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = global::DataSync.ProcedureService.LoadByIdentifier(procedureId).A.FirstOrDefault();
            global::DataSync.DebtorTable.DebtorRow debtor = global::DataAccess.DebtorRepository.LoadDebtorDefault(debtorId).A.FirstOrDefault();
            global::CreditorRegistry.ManagerDataSet.ManagerRow manager = global::DataAccess.DebtorRepository2.B(managerId).A.FirstOrDefault();

            return BuildMessage(settings, procedure, debtor, manager, includeManager);
        }
        /// <summary>
        /// Builds the common header used by nearly every message: a debtor section and a manager
        /// section, passed as the first and second format arguments of bI. The court row is loaded
        /// once from procedure.IdentifierValue2 and shared by both sections. The first row of that
        /// lookup is read directly, so the procedure must point at an existing court.
        /// </summary>
        public static string BuildMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::DataSync.DebtorTable.DebtorRow debtor, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, bool includeManager = true)
        {
            StringBuilder text = new StringBuilder();
            global::CreditorRegistry.BankContactCollection.ContactRow court = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0];
            string managerText = string.Empty;
            // With includeManager set, managerText becomes aOh + the dative document text + aOI +
            // a manager name. The name is the first non-empty value among the aMg column read by
            // GetRowValueText, Column07, Column06, Column08 and Column09 joined, and anr. With
            // includeManager false, BuildManagerDetails gets an empty string.
            if (includeManager)
            {
                string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure,
                    global::OBVEVO.Domain.Declension.Padezh.Dative, false, false, true);
                string managerName = global::DataSync.ProcedureService.GetRowValueText(manager, global::App.Resources.StringTable.aMg(), string.Empty);

                if (string.IsNullOrEmpty(managerName))
                { managerName = global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Standard); }
                if (string.IsNullOrEmpty(managerName))
                { managerName = global::App.Resources.StringTable.anr(); }

                managerText = managerText + global::App.Resources.StringTable.aOh() + documentText + global::App.Resources.StringTable.aOI() + managerName;
            }

            text.AppendFormat(global::App.Resources.StringTable.bI(), BuildDebtorSection(settings, procedure, manager, debtor, court), BuildManagerSection(settings, procedure, manager, court, managerText));

            return text.ToString();
        }
        /// <summary>
        /// Chooses the builder for a message. For MessageKind.a, the CourtActKind selects one of
        /// nine builders. The finish, completion and discharge builders are given a null finish
        /// model, so they use the default act title, the default dates and the court from the
        /// lookup. MessageKind O, I, h and e go to the manager notice, the ownership builder and
        /// the two short-notice builders whatever actKind is. Every other combination falls through
        /// to the plain BuildMessage header with AppendHearingDate.
        /// </summary>
        public static string BuildMessageByType(MessageKind messageKind, CourtActKind actKind, global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            switch (messageKind)
            {
                case MessageKind.a:
                    {
                        // actKind is not passed on, so inside a shared builder the wording depends
                        // only on the procedure, debtor, manager and settings. The five
                        // introduction kinds, for example, differ only through the procedure's own
                        // kind.
                        switch (actKind)
                        {
                            case CourtActKind.IntroduceExternalManagement:
                            case CourtActKind.DeclareLiquidation:
                            case CourtActKind.IntroduceObservation:
                            case CourtActKind.IndividualRestructuring:
                            case CourtActKind.IndividualAssetSale:
                                return BuildIntroductionMessage(settings, procedure, manager, debtor);
                            case CourtActKind.CompleteRestructuring:
                            case CourtActKind.CompleteAssetSale:
                            case CourtActKind.CompleteLiquidation:
                                return BuildFinishMessage(settings, procedure, manager, debtor, null);
                            case CourtActKind.TerminateProceedings:
                                return BuildCompletionMessage(settings, procedure, manager, debtor, null);
                            case CourtActKind.ThirdPartyRepayment:
                                return BuildThirdPartyRepaymentMessage(settings, procedure, manager, debtor);
                            case CourtActKind.ManagerActionsUnlawful:
                                return BuildManagerActionsMessage(settings, procedure, manager, debtor);
                            case CourtActKind.ManagerDamages:
                                return BuildManagerDamagesMessage(settings, procedure, manager, debtor);
                            case CourtActKind.DischargeDenied:
                                return BuildDischargeDeniedMessage(settings, procedure, manager, debtor, null);
                            case CourtActKind.DeveloperBankruptcy:
                                return BuildDeveloperMessage(settings, procedure, debtor);
                            case CourtActKind.ExtendProcedureTerm:
                                return BuildExtensionMessage(settings, procedure, manager, debtor);
                        }

                        // An actKind not matched above leaves the switch here and reaches the
                        // fallback at the end, as does MessageKind.a with such an actKind.
                        break;
                    }
                case MessageKind.O:
                    return BuildManagerNotice(settings, procedure, manager);
                case MessageKind.I:
                    return BuildOwnershipMessage(settings, procedure, manager, debtor);
                case MessageKind.h:
                    return BuildShortNotice(settings, procedure, manager, debtor);
                case MessageKind.e:
                    return BuildShortNoticeAlt(settings, procedure, manager, debtor);
            }

            // The fallback builds the header with includeManager true and passes null as the last
            // argument of AppendHearingDate.
            return TextExtensions.AppendHearingDate(BuildMessage(settings, procedure, debtor, manager, true), settings, procedure, null);
        }
        /// <summary>
        /// Builds the public court notice: the common header, two line breaks, then BzU with the
        /// court name in the genitive, procedure.G and DebtorRepository2.A(manager, false). One of
        /// four closing texts follows, chosen by alternative and manager.Column05. With alternative
        /// set the choice is Bzu or BzV; otherwise it is Bzv or BzW. The first of each pair applies
        /// when Column05 is false. Example: alternative true with Column05 true gives BzV.
        /// </summary>
        public static string BuildCourtNotice(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, bool alternative = false)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            string courtName = global::App.Resources.StringTable.anr();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            // The court name stays anr unless courts.A.ab is above zero; in that case the first
            // court's b text is declined to the genitive. The same guard appears in most builders
            // below.
            if (courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            text.AppendFormat(global::App.Resources.StringTable.BzU(), courtName, procedure.G, global::DataAccess.DebtorRepository2.A(manager, false));
            if (alternative)
            {
                if (!manager.Column05)
                {
                    text.Append(global::App.Resources.StringTable.Bzu());
                }
                else
                {
                    text.Append(global::App.Resources.StringTable.BzV());
                }
            }
            else if (!manager.Column05)
            {
                text.Append(global::App.Resources.StringTable.Bzv());
            }
            else
            {
                text.Append(global::App.Resources.StringTable.BzW());
            }

            // BuildKindText receives procedure.a and procedure.al and produces the genitive kind
            // text, which Bzw places with the trimmed genitive debtor name.
            string kindText = global::App.Data4.FoundationTextBuilder.BuildKindText(procedure.a, procedure.al, global::OBVEVO.Domain.Declension.Padezh.Genitive, false, true);
            text.AppendFormat(global::App.Resources.StringTable.Bzw(), kindText, debtorName);
            // settings is read here without a null check, so callers must pass a settings object.
            // The decree text receives the first court row, or null from FirstOrDefault.
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(MessageTextFormatter.BuildDecreeText(procedure, courts.A.FirstOrDefault()));
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the completion text: header, two line breaks, BzX with the act title, court name,
        /// act dates and procedure.G, then Bzx naming the debtor. Debtors that IsIndividualDebtor
        /// accepts are named by the genitive declined name, all others by debtor.B. With a null
        /// finish, as from BuildMessageByType, the helpers give the avo title, the aOQ dates and
        /// the first court in the genitive. With a model, as from BuildCourtMessage, those three
        /// values come from the model.
        /// </summary>
        private static string BuildCompletionMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish = null)
        {
            StringBuilder text = new StringBuilder();
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            string actTitle = GetCourtActTitle(finish); string actDates = GetCourtActDates(finish); string courtName = GetCourtName(courts, finish);

            text.AppendFormat(global::App.Resources.StringTable.BzX(), actTitle, courtName, actDates, procedure.G);
            if (isIndividual)
            {
                text.AppendFormat(global::App.Resources.StringTable.Bzx(), debtorName);
            }
            else
            {
                text.AppendFormat(global::App.Resources.StringTable.Bzx(), debtor.B);
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the third-party repayment text. Unlike most builders, the debtor name here is
        /// declined to the dative, while the court name is genitive. courtDetails joins the first
        /// court's F, f, G and g parts and stays anr when courts.A.ab is zero.
        /// </summary>
        private static string BuildThirdPartyRepaymentMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            StringBuilder text = new StringBuilder();
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Dative).Trim();
            string courtName = global::App.Resources.StringTable.anr(); string courtDetails = global::App.Resources.StringTable.anr();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);

                courtDetails = global::AmaCore.TextUtils.JoinParts(
                    courts.A[0].F, courts.A[0].f, courts.A[0].G, courts.A[0].g, global::AmaCore.TextUtils.JoinMode.Standard);
            }

            // AppendLine on the header ends its last line, and the next AppendLine leaves one
            // blank line. BzY, a line break, the Bzy line and BzZ follow. Both uses of the debtor
            // choose between the dative name for individuals and debtor.B for others.
            text.AppendLine(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine();
            text.AppendFormat(global::App.Resources.StringTable.BzY(), courtName, procedure.G, isIndividual ? debtorName : debtor.B);
            text.AppendLine();
            text.AppendLine(global::App.Resources.StringTable.Bzy());
            text.AppendFormat(global::App.Resources.StringTable.BzZ(), isIndividual ? debtorName : debtor.B, courtName, courtDetails);
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(MessageTextFormatter.BuildDecreeText(procedure, courts.A.FirstOrDefault()));
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the discharge-denied text. The defaults are the avo title, the aOQ dates and the
        /// first court in the genitive, or anr. The title, dates and court name come from the
        /// finish model only when three conditions all hold: the kind from FindAssetType is F or e,
        /// a model is given, and its ReleaseType is NotAccepted. Example: kind E with a NotAccepted
        /// model still prints the defaults. Bzz then uses the genitive declined debtor name whether
        /// or not the debtor is an individual.
        /// </summary>
        private static string BuildDischargeDeniedMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish = null)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            string courtName = global::App.Resources.StringTable.anr();
            string actTitle = global::App.Resources.StringTable.avo();
            string actDates = global::App.Resources.StringTable.aOQ();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            // This kind comes from FindAssetType(procedure.a, null), the same source used by the
            // finish, extension, introduction and creditor builders. The header sections use
            // GetKindForDocument instead.
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.RecordHelper.FindAssetType(procedure.a, null);
            if ((kind == global::App.Data4.RecordHelper.OwnershipType2.F || kind == global::App.Data4.RecordHelper.OwnershipType2.e) && finish != null &&
                finish.ReleaseType == global::OBVEVO.Domain.ManagerProcedure.ReleaseType.NotAccepted)
            {
                actTitle = GetCourtActTitle(finish); actDates = GetCourtActDates(finish); courtName = GetCourtName(courts, finish);
            }

            text.AppendFormat(global::App.Resources.StringTable.BzX(), actTitle, courtName, actDates, procedure.G);
            text.AppendFormat(global::App.Resources.StringTable.Bzz(), debtorName);
            return text.ToString();
        }
        /// <summary>
        /// Builds the text for a court act about the manager's actions. bAA takes six values: the
        /// court name, procedure.G, the manager's genitive name from FioDeclension.Decline, the
        /// debtor (genitive declined name for individuals, debtor.B otherwise), the simple genitive
        /// document text from GetDocumentTextSimple and the fuller genitive one from
        /// GetDocumentText, in that order.
        /// </summary>
        private static string BuildManagerActionsMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            string managerName = TextExtensions.GetDeclinedName(global::DataSync.FioDeclension.Decline(manager),
                global::OBVEVO.Domain.Declension.Padezh.Genitive);

            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Genitive, false, true, true);
            string shortDocumentText = global::App.Data4.FoundationTextBuilder.GetDocumentTextSimple(procedure,
                global::OBVEVO.Domain.Declension.Padezh.Genitive, true, true);
            string courtName = global::App.Resources.StringTable.anr();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            StringBuilder text = new StringBuilder();
            text.AppendLine(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine();
            text.AppendFormat(global::App.Resources.StringTable.bAA(), courtName, procedure.G, managerName,
                isIndividual ? debtorName : debtor.B, shortDocumentText, documentText);
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(MessageTextFormatter.BuildDecreeText(procedure, courts.A.FirstOrDefault()));
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the text for a court act on damages from the manager. procedureText is the bAa
        /// text, preceded by the simple genitive document text when that text is non-empty. The
        /// rest mirrors BuildManagerActionsMessage, using the bAB format.
        /// </summary>
        private static string BuildManagerDamagesMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            string managerName = TextExtensions.GetDeclinedName(global::DataSync.FioDeclension.Decline(manager), global::OBVEVO.Domain.Declension.Padezh.Genitive);
            string courtName = global::App.Resources.StringTable.anr();
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            if (courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentTextSimple(procedure, global::OBVEVO.Domain.Declension.Padezh.Genitive, true, true);
            string procedureText = global::App.Resources.StringTable.bAa();
            if (!string.IsNullOrEmpty(documentText))
            {
                procedureText = documentText + procedureText;
            }

            StringBuilder text = new StringBuilder();
            text.AppendLine(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine();
            text.AppendFormat(global::App.Resources.StringTable.bAB(), courtName, procedure.G, managerName, isIndividual ? debtorName : debtor.B, procedureText);
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine();
                text.Append(MessageTextFormatter.BuildDecreeText(procedure, courts.A.FirstOrDefault()));
            }
            return text.ToString();
        }
        /// <summary>
        /// Returns an empty string for a null procedure. The header is not built from the rows
        /// passed in: BuildMessageById reloads them, using the procedure's IdentifierValue4, B and
        /// A as the procedure, debtor and manager ids in that order. That is why this builder takes
        /// no manager parameter.
        /// </summary>
        private static string BuildDeveloperMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            if (procedure == null)
            {
                return string.Empty;
            }

            StringBuilder text = new StringBuilder();
            text.AppendLine(BuildMessageById(settings, procedure.IdentifierValue4, procedure.B, procedure.A, true));
            text.AppendLine();
            string courtName = global::App.Resources.StringTable.anr();
            global::CreditorRegistry.BankContactCollection.ContactRow court = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A.FirstOrDefault();
            // The court name is declined only when a court row exists, court.ad() returns false
            // and court.b is non-empty; otherwise it stays anr. The same row, which may be null,
            // goes to AppendMessageBlock.
            if (court != null && !court.ad() && !string.IsNullOrEmpty(court.b))
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(court.b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            text.AppendFormat(global::App.Resources.StringTable.bAb(), courtName);
            // The case value is procedure.G, or anr when procedure.Bg() returns true.
            string caseNumber = procedure.Bg() ? global::App.Resources.StringTable.anr() : procedure.G;
            text.AppendFormat(global::App.Resources.StringTable.bAC(), caseNumber, debtor.B);
            text.Append(global::App.Resources.StringTable.bAc());
            if (settings.ShowDateNextCourtHearing)
            {
                TextExtensions.AppendMessageBlock(text, procedure, court);
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the text for an extended procedure term in three parts. First comes an opening
        /// that depends on whether a court document date is known. Next comes a kind-specific
        /// sentence naming the procedure and the debtor. Last comes a closing with the DateValue8
        /// date, a genitive document text, and the hearing date and place. The court date comes
        /// from GetLastCourtDocDate on procedure.aI and is read only when Column50 is not null.
        /// </summary>
        private static string BuildExtensionMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            StringBuilder text = new StringBuilder();
            string header = BuildMessage(settings, procedure, debtor, manager);
            text.AppendLine(header);
            string courtDocDate = string.Empty;
            if (!procedure.IsColumn50Null())
            {
                courtDocDate = GetLastCourtDocDate(procedure.aI);
            }

            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Nominative, true, true, true);
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.RecordHelper.FindAssetType(procedure.a, null);
            string courtName = global::App.Resources.StringTable.anr();
            string courtDetails = global::App.Resources.StringTable.anr();

            // Without a court document date the opening is bAD + the lowercased nominative
            // document text + bAd. No court lookup happens, so courtName and courtDetails stay anr
            // for the closing sentence at the end.
            if (string.IsNullOrWhiteSpace(courtDocDate))
            {
                text.Append(global::App.Resources.StringTable.bAD());
                text.Append(documentText.ToLower());
                text.Append(global::App.Resources.StringTable.bAd());
            }
            else
            {
                // With a date, the document text keeps its case and the court is looked up.
                // courtDetails joins f, G and g behind an empty first part, the court name is
                // genitive, and bAF carries the date.
                text.Append(documentText);
                text.Append(global::App.Resources.StringTable.bAd());
                text.Append(global::App.Resources.StringTable.bAE());
                global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                if (courts.A.ab > 0)
                {
                    courtDetails = global::AmaCore.TextUtils.JoinParts(
                        string.Empty, courts.A[0].f, courts.A[0].G, courts.A[0].g, global::AmaCore.TextUtils.JoinMode.Standard);

                    courtName = global::AmaCore.TextUtils.DeclinePhrase(
                        courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
                }

                text.Append(courtName);
                text.Append(global::App.Resources.StringTable.Vi());
                if (string.IsNullOrEmpty(courtDocDate))
                {
                    text.Append(global::App.Resources.StringTable.bAe());
                }
                else
                {
                    text.AppendFormat(global::App.Resources.StringTable.bAF(), courtDocDate);
                }

                text.Append(global::App.Resources.StringTable.anD());
                // The aas text goes before the case number procedure.G only when procedure.f does
                // not contain the and resource text. IndexOf with a string argument compares using
                // the current culture.
                if (procedure.f.IndexOf(global::App.Resources.StringTable.@and()) == -1)
                {
                    text.Append(global::App.Resources.StringTable.aas());
                }

                text.Append(procedure.G);
                text.Append(global::App.Resources.StringTable.d());
            }
            string procedureName = string.Empty;
            // The procedure name and the debtor wording depend on the FindAssetType kind. B/D use
            // bAf and debtor.B. e/F use bAh and a genitive person name. b/d use bAj with bAK.
            // Every other kind uses bAj with bAk. procedureName is used again in the closing
            // sentence.
            switch (kind)
            {
                case global::App.Data4.RecordHelper.OwnershipType2.B:
                case global::App.Data4.RecordHelper.OwnershipType2.D:
                    {
                        procedureName = global::App.Resources.StringTable.bAf();
                        text.Append(global::App.Resources.StringTable.bAG()).Append(procedureName).Append(global::App.Resources.StringTable.bAg());
                        text.Append(debtor.B).Append(global::App.Resources.StringTable.bAH());
                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.e:
                case global::App.Data4.RecordHelper.OwnershipType2.F:
                    {
                        procedureName = global::App.Resources.StringTable.bAh();
                        // The words around the person name follow the same date test as the
                        // opening: bAI and bAJ when no court document date is known, bAi and apu
                        // when one is.
                        if (string.IsNullOrWhiteSpace(courtDocDate))
                        {
                            text.Append(global::App.Resources.StringTable.bAI());
                        }
                        else
                        {
                            text.Append(global::App.Resources.StringTable.bAi());
                        }

                        text.Append(procedureName);

                        // For e and F the name is built from the aiL, aiM and ail columns only to
                        // test whether it is empty. When it is non-empty, the printed name is the
                        // genitive form from DeclineFioInfo; otherwise it is anr.
                        string personName = global::AmaCore.TextUtils.FormatPersonName(global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.aiL(), string.Empty), global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.aiM(), string.Empty), global::DataSync.ProcedureService.GetRowValueText(debtor, global::App.Resources.StringTable.ail(), string.Empty));

                        string debtorName = global::App.Resources.StringTable.anr();

                        if (!string.IsNullOrEmpty(personName))
                        {
                            debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive);
                        }

                        text.Append(debtorName);
                        if (string.IsNullOrWhiteSpace(courtDocDate))
                        {
                            text.Append(global::App.Resources.StringTable.bAJ());
                        }
                        else
                        {
                            text.Append(global::App.Resources.StringTable.apu());
                        }

                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.b:
                case global::App.Data4.RecordHelper.OwnershipType2.d:
                    {
                        procedureName = global::App.Resources.StringTable.bAj();
                        text.Append(global::App.Resources.StringTable.bAG()).Append(procedureName);
                        text.Append(global::App.Resources.StringTable.bAK()); text.Append(debtor.B).Append(global::App.Resources.StringTable.bAH());
                        break;
                    }
                default:
                    {
                        procedureName = global::App.Resources.StringTable.bAj();
                        text.Append(global::App.Resources.StringTable.bAG()).Append(procedureName).Append(global::App.Resources.StringTable.bAk());
                        text.Append(debtor.B).Append(global::App.Resources.StringTable.bAH());
                        break;
                    }
            }

            // The DateValue8 date is printed only when Column15 is not null; otherwise the aOy
            // text takes its place.
            if (procedure.IsColumn15Null())
            {
                text.Append(global::App.Resources.StringTable.aOy());
            }
            else
            {
                text.Append(procedure.DateValue8.ToShortDateString());
            }

            text.Append(global::App.Resources.StringTable.bAL());
            text.Append(global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Genitive, false, false, false));
            text.Append(global::App.Resources.StringTable.bAl()).Append(procedureName).Append(global::App.Resources.StringTable.bAM());
            // The hearing part is bAm followed by TJ when Column04 is null. Otherwise it is
            // DateValue6's short date, aoB and its short time, both in the current culture's
            // patterns.
            if (procedure.IsColumn04Null())
            {
                text.Append(global::App.Resources.StringTable.bAm()).Append(global::App.Resources.StringTable.TJ());
            }
            else
            {
                text.Append(procedure.DateValue6.Date.ToShortDateString()).Append(global::App.Resources.StringTable.aoB());
                text.Append(procedure.DateValue6.ToShortTimeString());
            }

            // The closing names the court and its details. These hold looked-up values only when a
            // court document date is known, and anr otherwise.
            text.Append(global::App.Resources.StringTable.bAN()).Append(courtName).Append(global::App.Resources.StringTable.bAn()); text.Append(courtDetails);
            return text.ToString();
        }
        /// <summary>
        /// Builds the introduction text: the header plus a sentence chosen by the FindAssetType
        /// kind, and a hearing line for some kinds. The first court row is read directly, so a
        /// court must exist. Kinds not named in the switch below get the header alone.
        /// </summary>
        private static string BuildIntroductionMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            string courtDetails = global::AmaCore.TextUtils.JoinParts(string.Empty, courts.A[0].f, courts.A[0].G, courts.A[0].g, global::AmaCore.TextUtils.JoinMode.Standard);
            string hearingDate = global::App.Resources.StringTable.aOQ(); string hours = global::App.Resources.StringTable.aOZ(); string minutes = global::App.Resources.StringTable.aOZ();
            // The hearing parts default to aOQ for the date and aOZ for both hours and minutes.
            // With Column04 set, the date becomes DateValue6 plus Ti. Hours and minutes are filled
            // only when the time is not exactly midnight, so a date-only hearing keeps the aOZ
            // placeholders.
            if (!procedure.IsColumn04Null())
            {
                hearingDate = procedure.DateValue6.ToShortDateString() + global::App.Resources.StringTable.Ti();
                if ((procedure.DateValue6.Hour > 0) || (procedure.DateValue6.Minute > 0))
                {
                    hours = procedure.DateValue6.Hour.ToString(); minutes = procedure.DateValue6.Minute.ToString();
                    // Single-digit minutes get the LocalText511 prefix; hours are never padded.
                    // Example: 9:05 gives hours 9 and minutes 5, and the 5 gets the prefix; 14:30
                    // gives 14 and 30 unchanged.
                    if (minutes.Length == 1)
                    {
                        minutes = global::App.Resources.StringTable.LocalText511() + minutes;
                    }
                }
            }

            // hearingText combines the date, hours, minutes and court details through bAO. It is
            // built once and shared by the A/C, E and e/F branches. decisionDate uses DateValue10
            // plus Ti when Column17 is not null, and aOQ otherwise.
            string hearingText = string.Format(global::App.Resources.StringTable.bAO(), hearingDate, hours, minutes, courtDetails);
            string decisionDate = global::App.Resources.StringTable.aOQ();
            if (!procedure.IsColumn17Null()) { decisionDate = procedure.DateValue10.ToShortDateString() + global::App.Resources.StringTable.Ti(); }

            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.RecordHelper.FindAssetType(procedure.a, null);
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Dative, false, true, true);

            // Here a non-null Column25 is used even when it is empty; only a null one falls back
            // to the four name columns joined by JoinWithSeparators. GetManagerDisplayName and
            // BuildSubsidiaryFullMessage also test Column25 for emptiness.
            string managerName = manager.IsColumn25Null() ? global::AmaCore.TextUtils.JoinWithSeparators(manager.Column07, manager.Column06, manager.Column08, manager.Column09) : manager.Column25;
            string appointmentText = string.Format(global::App.Resources.StringTable.bAo(), documentText, managerName);
            // A/C name debtor.B and add the hearing through bAp. Secondary/b/Primary/d use the
            // decision date and debtor.B in the genitive, then an optional message block. B/D add
            // only the optional message block. E uses the genitive person name and the bAp
            // hearing. e/F use the decision date, the genitive person name, and a bAR hearing
            // line.
            switch (kind)
            {
                case global::App.Data4.RecordHelper.OwnershipType2.A:
                case global::App.Data4.RecordHelper.OwnershipType2.C:
                    {
                        text.AppendLine();
                        text.Append(global::App.Resources.StringTable.aOz() + debtor.B + global::App.Resources.StringTable.bAP() + appointmentText).AppendLine();
                        text.AppendFormat(global::App.Resources.StringTable.bAp(), hearingText);
                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.Secondary:
                case global::App.Data4.RecordHelper.OwnershipType2.b:
                case global::App.Data4.RecordHelper.OwnershipType2.Primary:
                case global::App.Data4.RecordHelper.OwnershipType2.d:
                    {
                        text.AppendLine();
                        text.Append(global::App.Resources.StringTable.aoc() + decisionDate + global::App.Resources.StringTable.aoD() + global::AmaCore.TextUtils.DeclinePhrase(debtor.B, global::OBVEVO.Domain.Declension.Padezh.Genitive) + global::App.Resources.StringTable.bAQ() + appointmentText);
                        if (settings.ShowDateNextCourtHearing)
                        {
                            TextExtensions.AppendMessageBlock(text, procedure, courts.A[0]);
                        }

                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.B:
                case global::App.Data4.RecordHelper.OwnershipType2.D:
                    {
                        if (settings.ShowDateNextCourtHearing)
                        {
                            TextExtensions.AppendMessageBlock(text, procedure, courts.A[0]);
                        }

                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.E:
                    {
                        global::OBVEVO.Domain.Declension.DeclensionFIOInfo declension = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(
                            debtor, null, null);
                        text.AppendLine();
                        text.Append(global::App.Resources.StringTable.aoE() +
                            TextExtensions.GetDeclinedName(declension, global::OBVEVO.Domain.Declension.Padezh.Genitive) + global::App.Resources.StringTable.bAq() + appointmentText);
                        text.AppendLine();
                        text.AppendFormat(global::App.Resources.StringTable.bAp(), hearingText);
                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.e:
                case global::App.Data4.RecordHelper.OwnershipType2.F:
                    {
                        global::OBVEVO.Domain.Declension.DeclensionFIOInfo declension = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(
                            debtor, null, null);

                        text.AppendLine();
                        text.Append(global::App.Resources.StringTable.aoc() + decisionDate + global::App.Resources.StringTable.aoF() +
                            TextExtensions.GetDeclinedName(declension, global::OBVEVO.Domain.Declension.Padezh.Genitive) + global::App.Resources.StringTable.bAQ() + appointmentText);
                        // Kind E always prints hearingText, but kinds e and F print it only when
                        // Column04 holds a hearing date. So text made only of placeholders never
                        // appears for e and F.
                        if (!procedure.IsColumn04Null())
                        {
                            text.AppendLine();
                            text.AppendFormat(global::App.Resources.StringTable.bAR(), hearingText);
                        }

                        break;
                    }
            }
            return text.ToString();
        }
        /// <summary>
        /// Builds the finish text. The act title, court name and dates come from the finish model
        /// when one is given and from defaults otherwise. releaseText starts as bAr with the
        /// undeclined person name and is rebuilt only for kinds e and F when a model is given.
        /// Kinds E, e, F and the Secondary/b/Primary/d group each have their own body; any other
        /// kind gets the header alone.
        /// </summary>
        private static string BuildFinishMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish = null)
        {
            StringBuilder text = new StringBuilder();
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.RecordHelper.FindAssetType(procedure.a, null);
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            // personName, built from w, X and x, is the undeclined form used by bAr and bAS.
            // debtorName and managerName are trimmed genitive forms.
            string personName = global::AmaCore.TextUtils.FormatPersonName(debtor.w, debtor.X, debtor.x);
            global::OBVEVO.Domain.Declension.DeclensionFIOInfo debtorDeclension = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
            global::OBVEVO.Domain.Declension.DeclensionFIOInfo managerDeclension = global::DataSync.FioDeclension.Decline(manager);

            string debtorName = TextExtensions.GetDeclinedName(debtorDeclension, global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
            string managerName = TextExtensions.GetDeclinedName(managerDeclension, global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();

            global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            string actTitle = GetCourtActTitle(finish); string courtName = GetCourtName(courts, finish); string actDates = GetCourtActDates(finish);
            string releaseText = string.Format(global::App.Resources.StringTable.bAr(), personName);
            // For e and F with a model, an Accepted release prints bAr, or bAS with the model's
            // ReleaseText when that text is not blank. Any other ReleaseType prints bAs with the
            // genitive debtor name. Both cases then add two line breaks and bAT with the manager's
            // genitive name. Example: Accepted with a blank ReleaseText yields bAr, two breaks and
            // bAT.
            if (finish != null)
            {
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.e || kind == global::App.Data4.RecordHelper.OwnershipType2.F)
                {
                    StringBuilder release = new StringBuilder();
                    if (finish.ReleaseType == global::OBVEVO.Domain.ManagerProcedure.ReleaseType.Accepted)
                    {
                        if (string.IsNullOrWhiteSpace(finish.ReleaseText))
                        {
                            release.Append(releaseText);
                        }
                        else
                        {
                            release.AppendFormat(global::App.Resources.StringTable.bAS(), personName, finish.ReleaseText);
                        }

                        release.AppendLine().AppendLine();
                    }
                    else
                    {
                        release.AppendFormat(global::App.Resources.StringTable.bAs(), debtorName);
                        release.AppendLine().AppendLine();
                    }

                    release.AppendFormat(global::App.Resources.StringTable.bAT(), managerName);
                    releaseText = release.ToString();
                }
            }

            // Kinds e and F produce identical text here, while E uses bAt and has no release part.
            // A null finish, as passed by BuildMessageByType, leaves releaseText at its bAr
            // default for e and F.
            switch (kind)
            {
                case global::App.Data4.RecordHelper.OwnershipType2.E:
                    {
                        text.AppendFormat(global::App.Resources.StringTable.BzX(), actTitle, courtName, actDates, procedure.G);
                        text.AppendFormat(global::App.Resources.StringTable.bAt(), debtorName);
                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.e:
                    {
                        text.AppendFormat(global::App.Resources.StringTable.BzX(), actTitle, courtName, actDates, procedure.G);
                        text.AppendFormat(global::App.Resources.StringTable.bAU(), debtorName); text.AppendLine().AppendLine(); text.Append(releaseText);
                        break;
                    }
                case global::App.Data4.RecordHelper.OwnershipType2.F:
                    {
                        text.AppendFormat(global::App.Resources.StringTable.BzX(), actTitle, courtName, actDates, procedure.G);
                        text.AppendFormat(global::App.Resources.StringTable.bAU(), debtorName); text.AppendLine().AppendLine(); text.Append(releaseText);
                        break;
                    }
                // This group does not use the act title or dates. It names only the court and the
                // case through bAu, then debtor.B through bAV.
                case global::App.Data4.RecordHelper.OwnershipType2.Secondary:
                case global::App.Data4.RecordHelper.OwnershipType2.b:
                case global::App.Data4.RecordHelper.OwnershipType2.Primary:
                case global::App.Data4.RecordHelper.OwnershipType2.d:
                    {
                        text.AppendFormat(global::App.Resources.StringTable.bAu(), courtName, procedure.G);
                        text.AppendFormat(global::App.Resources.StringTable.bAV(), debtor.B);
                        break;
                    }
            }
            return text.ToString();
        }
        /// <summary>
        /// Builds a standalone notice about the manager, without the common header. A null
        /// procedure or manager yields an empty string. The notice names the court (genitive, or
        /// anr) and the manager (Column02, Column04, Column03, or anr), followed by a contacts line
        /// collected in a separate builder so that it can be left out when empty. settings is read
        /// without ?. here, unlike in BuildManagerDetails, so it must not be null.
        /// </summary>
        private static string BuildManagerNotice(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
        {
            if (procedure == null || manager == null)
            {
                return string.Empty;
            }

            StringBuilder text = new StringBuilder();
            string courtName = string.Empty;
            // The court lookup runs only when Column05 is not null. A court with an empty b text
            // also leaves the name empty, and an empty name then becomes anr.
            if (!procedure.IsColumn05Null())
            {
                global::CreditorRegistry.BankContactCollection courts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
                if (courts.A.Any())
                {
                    global::CreditorRegistry.BankContactCollection.ContactRow court = courts.A[0];
                    if (!string.IsNullOrEmpty(court.b))
                    {
                        courtName = global::AmaCore.TextUtils.DeclinePhrase(court.b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
                    }
                }
            }

            if (string.IsNullOrEmpty(courtName))
            {
                courtName = global::App.Resources.StringTable.anr();
            }

            text.AppendFormat(global::App.Resources.StringTable.bAv(), courtName);
            string managerName = global::AmaCore.TextUtils.FormatPersonName(manager.IsColumn02Null() ? string.Empty : manager.Column02, manager.IsColumn04Null() ? string.Empty : manager.Column04, manager.IsColumn03Null() ? string.Empty : manager.Column03);
            if (string.IsNullOrEmpty(managerName))
            {
                managerName = global::App.Resources.StringTable.anr();
            }

            text.AppendFormat(global::App.Resources.StringTable.bAW(), managerName);
            // Contacts are assembled in a fixed order: Column30 (bAw), Column31 (bAX), the four
            // opt-in contact fields, then the display name (bAx). Where the code adds separators
            // itself, the first item gets nx and later items get LocalText487, chosen by whether
            // contacts is still empty. Example: no Column30 and a Column31 value puts nx before
            // bAX.
            StringBuilder contacts = new StringBuilder();
            if (!manager.IsColumn30Null() && !string.IsNullOrEmpty(manager.Column30))
            {
                contacts.AppendFormat(global::App.Resources.StringTable.bAw(), manager.Column30);
            }

            if (!manager.IsColumn31Null() && !string.IsNullOrEmpty(manager.Column31))
            {
                contacts.Append(contacts.Length == 0 ? global::App.Resources.StringTable.nx() : global::App.Resources.StringTable.LocalText487());
                contacts.AppendFormat(global::App.Resources.StringTable.bAX(), manager.Column31);
            }

            if (settings.ShowTelephoneAU)
            {
                TextExtensions.AppendSeparated(contacts, MessageTextFormatter.FormatFirstField(manager));
            }

            if (settings.ShowFaxAU)
            {
                TextExtensions.AppendSeparated(contacts, MessageTextFormatter.FormatSecondField(manager));
            }

            if (settings.ShowMobilePhoneAU)
            {
                TextExtensions.AppendSeparated(contacts, MessageTextFormatter.FormatThirdField(manager));
            }

            if (settings.ShowEMailAU)
            {
                TextExtensions.AppendSeparated(contacts, MessageTextFormatter.ResolveSubject(manager, procedure));
            }

            // GetManagerDisplayName can return an empty string, and then no organization item is
            // added.
            string organizationName = GetManagerDisplayName(manager);
            if (!string.IsNullOrEmpty(organizationName))
            {
                contacts.Append(contacts.Length == 0 ? global::App.Resources.StringTable.nx() : global::App.Resources.StringTable.LocalText487());
                contacts.AppendFormat(global::App.Resources.StringTable.bAx(), organizationName);
            }

            // When there is no contact item at all, neither the contacts nor their aB ending is
            // written, and the text goes straight on to bAY and bAy.
            if (contacts.Length > 0)
            {
                contacts.Append(global::App.Resources.StringTable.aB()); text.Append(contacts);
            }

            text.Append(global::App.Resources.StringTable.bAY());
            text.Append(global::App.Resources.StringTable.bAy());
            return text.ToString();
        }
        /// <summary>
        /// Adds ownership wording to the header only when IsJointOwnershipInDb accepts procedure.a.
        /// The wording is bAZ and bAz with the genitive debtor name, then baA when both Column20
        /// and Column21 are null and baa when either one is set. When enabled, the decree text is
        /// built without a court row.
        /// </summary>
        private static string BuildOwnershipMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            if (global::App.Data4.RecordHelper.IsJointOwnershipInDb(procedure.a))
            {
                text.AppendLine().AppendLine();
                string debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null),
                    global::OBVEVO.Domain.Declension.Padezh.Genitive).Trim();
                text.AppendFormat(global::App.Resources.StringTable.bAZ(), debtorName); text.AppendLine().AppendFormat(global::App.Resources.StringTable.bAz(), debtorName);
                if (procedure.IsColumn20Null() && procedure.IsColumn21Null())
                {
                    text.AppendLine().AppendFormat(global::App.Resources.StringTable.baA(), debtorName);
                }
                else
                {
                    text.AppendLine().AppendFormat(global::App.Resources.StringTable.baa(), debtorName);
                }
            }

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Creditor notice built entirely from ids stored in the procedure. The court and debtor
        /// rows load only for non-empty ids, and a missing court or debtor gives an empty result.
        /// </summary>
        public static string BuildCreditorNotice(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, string closingText, bool shortDate = false, global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings = null)
        {
            StringBuilder text = new StringBuilder();
            global::App.Data4.RecordHelper.OwnershipType2 kind = global::App.Data4.RecordHelper.FindAssetType(procedure.a, null);
            global::CreditorRegistry.BankContactCollection.ContactRow court = null;
            // A non-empty court or debtor id reads the first row of its lookup directly, so an id
            // that does not resolve does not leave the row null.
            if (procedure.IdentifierValue2 != Guid.Empty)
            {
                court = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0];
            }

            global::DataSync.DebtorTable.DebtorRow debtor = null;
            if (procedure.B != Guid.Empty)
            {
                debtor = global::DataAccess.DebtorRepository.LoadDebtorDefault(procedure.B).A[0];
            }

            if (debtor == null || court == null)
            {
                return string.Empty;
            }

            string debtorName = global::App.Resources.StringTable.aOe();
            // Kinds e, F and E are named by the genitive declined name and all other kinds by
            // debtor.B. Any kind gets the aOe text when debtor.ap() returns true.
            if (kind == global::App.Data4.RecordHelper.OwnershipType2.e || kind == global::App.Data4.RecordHelper.OwnershipType2.F || kind == global::App.Data4.RecordHelper.OwnershipType2.E)
            {
                if (!debtor.ap())
                {
                    debtorName = TextExtensions.GetDeclinedName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Genitive);
                }
            }
            else
            {
                if (!debtor.ap())
                {
                    debtorName = debtor.B;
                }
            }

            // Each debtor value below starts as a placeholder and takes the row value when its
            // check (at, ar, br, bq, Cc or bk) returns false. The placeholders differ: debtorCode
            // and debtorNumber fall back to anr, the rest to aOe. debtorAddress is used raw here,
            // without FormatSplitName.
            string debtorCode = global::App.Resources.StringTable.anr();
            if (!debtor.at())
            {
                debtorCode = debtor.D;
            }

            string debtorNumber = global::App.Resources.StringTable.anr();
            if (!debtor.ar())
            {
                debtorNumber = debtor.C;
            }

            string debtorPlace = global::App.Resources.StringTable.aOe();
            if (!debtor.br())
            {
                debtorPlace = debtor.aC;
            }

            string debtorDate = global::App.Resources.StringTable.aOe();
            if (!debtor.bq())
            {
                debtorDate = debtor.ab.ToShortDateString();
            }

            string extraDate = global::App.Resources.StringTable.aOe();
            if (!debtor.Cc())
            {
                extraDate = debtor.ah.ToShortDateString();
            }

            string debtorAddress = global::App.Resources.StringTable.aOe();
            if (!debtor.bk())
            {
                debtorAddress = debtor.y;
            }

            // The identity text joins h, I, i and J only when none of Bc(), Bd(), Be() and Bf()
            // returns true; if any one does, it stays anr. For kind F with debtor.aj true, aOU
            // replaces the result.
            string identityText = global::App.Resources.StringTable.anr();
            if (!debtor.Bc() && !debtor.Bd() && !debtor.Be() && !debtor.Bf())
            {
                identityText = global::AmaCore.TextUtils.JoinParts(
                    debtor.h, debtor.I, debtor.i, debtor.J, global::AmaCore.TextUtils.JoinMode.Standard);
            }

            if (kind == global::App.Data4.RecordHelper.OwnershipType2.F && debtor.aj)
            {
                identityText = global::App.Resources.StringTable.aOU();
            }

            // courtName passes through DeclineIfEnabled, so its case follows the
            // UseProxyCredentials setting rather than always being genitive as in the other
            // builders.
            string courtName = global::App.Resources.StringTable.anr();
            if (!court.ad())
            {
                courtName = DeclineIfEnabled(court.b);
            }

            string caseNumber = global::App.Resources.StringTable.aOe();
            if (!procedure.Bg())
            {
                caseNumber = procedure.G;
            }

            // decisionDate is aOu when procedure.Bj() returns true. Otherwise it is DateValue1 in
            // the current culture's short or long date pattern, chosen by shortDate.
            string decisionDate = global::App.Resources.StringTable.aOu();
            if (!procedure.Bj())
            {
                if (shortDate)
                {
                    decisionDate = procedure.DateValue1.ToShortDateString();
                }
                else
                {
                    decisionDate = procedure.DateValue1.ToLongDateString();
                }
            }

            string documentTitle = string.Empty;
            string documentNote = string.Empty;
            // The document title and note stay empty unless records.A.f from the record lookup on
            // procedure.a is above zero. In that case the title is the nominative document text,
            // and the note is aOV for kind F or the first record's C value otherwise.
            global::CreditorRegistry.RecordSet2 records = global::DataSync.RecordQueries.LoadByIdInTransaction(procedure.a, null, null);
            if (records.A.f > 0)
            {
                documentTitle = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Nominative, false, false, true);
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.F) { documentNote = global::App.Resources.StringTable.aOV(); }
                else
                {
                    documentNote = records.A[0].C;
                }
            }

            if ((debtor != null) && (court != null) && (procedure != null))
            {
                StringBuilder details = new StringBuilder(); string namesText;
                // The details format depends on the kind. e and F use aOv with five values
                // including extraDate (kind F) or aOW with four values, then an optional aOl line
                // for D, then aOw with the identity and names texts. E uses baB without debtorCode
                // or bab with it. Every other kind uses aOX with the code, number and identity.
                if (kind == global::App.Data4.RecordHelper.OwnershipType2.e || kind == global::App.Data4.RecordHelper.OwnershipType2.F)
                {
                    namesText = string.Empty;
                    if (!debtor.bv())
                    {
                        if (!string.IsNullOrEmpty(debtor.aE))
                        {
                            // namesText gets the LocalText487 prefix only when FormatWithCount
                            // returns text, so an empty result adds nothing to the aOw slot.
                            namesText = global::AppointmentSync.DebtorNameFormatter.FormatWithCount(debtor, true);
                            if (!string.IsNullOrEmpty(namesText))
                            {
                                namesText = global::App.Resources.StringTable.LocalText487() + namesText;
                            }
                        }
                    }

                    if (kind == global::App.Data4.RecordHelper.OwnershipType2.F)
                    {
                        details.AppendFormat(global::App.Resources.StringTable.aOv(), debtorDate, debtorPlace, extraDate, debtorAddress, debtorNumber);
                    }
                    else
                    {
                        details.AppendFormat(global::App.Resources.StringTable.aOW(), debtorDate, debtorPlace, debtorAddress, debtorNumber);
                    }

                    if (!debtor.at())
                    {
                        if (!string.IsNullOrEmpty(debtor.D))
                        { details.AppendFormat(global::App.Resources.StringTable.aOl(), debtor.D); }
                    }

                    details.AppendFormat(global::App.Resources.StringTable.aOw(), identityText, namesText);
                }
                else if (kind == global::App.Data4.RecordHelper.OwnershipType2.E)
                {
                    // debtorCode equals anr when debtor.at() returned true, and also when D itself
                    // holds the anr text. In either case baB is used and the code is left out.
                    if (debtorCode == global::App.Resources.StringTable.anr())
                    {
                        details.AppendFormat(global::App.Resources.StringTable.baB(), debtorNumber, identityText);
                    }
                    else
                    {
                        details.AppendFormat(global::App.Resources.StringTable.bab(), debtorCode, debtorNumber, identityText);
                    }
                }
                else { details.AppendFormat(global::App.Resources.StringTable.aOX(), debtorCode, debtorNumber, identityText); }

                text.AppendFormat(global::App.Resources.StringTable.baC(), documentTitle, debtorName);
                text.AppendFormat(global::App.Resources.StringTable.bac(), details);
                // ShortValue1 is cast to VoteResult2. B prints the court name in baD. b prints
                // procedure.am in the genitive in bad instead of the court name. Any other value
                // uses baE with the court name.
                switch ((global::App.Data4.RecordHelper.VoteResult2)procedure.ShortValue1)
                {
                    case global::App.Data4.RecordHelper.VoteResult2.B:
                        text.AppendFormat(global::App.Resources.StringTable.baD(), courtName);
                        break;
                    case global::App.Data4.RecordHelper.VoteResult2.b:
                        text.AppendFormat(global::App.Resources.StringTable.bad(), global::AmaCore.TextUtils.DeclinePhrase(procedure.am, global::OBVEVO.Domain.Declension.Padezh.Genitive));
                        break;
                    default:
                        text.AppendFormat(global::App.Resources.StringTable.baE(), courtName);
                        break;
                }

                text.AppendFormat(global::App.Resources.StringTable.bae(), decisionDate, caseNumber, documentNote);

                // The manager row is loaded by procedure.A and its first row is read directly, so
                // a manager must exist for the procedure. Each manager value then falls back to a
                // placeholder. The name becomes an empty string unless all three name columns are
                // non-null. The organization and address texts become aGL, and codes and numbers
                // become anr.
                global::CreditorRegistry.ManagerDataSet.ManagerRow manager = global::DataAccess.DebtorRepository2.B(procedure.A).A[0];
                string managerName = string.Empty;
                if (!manager.IsColumn02Null() && !manager.IsColumn04Null() && !manager.IsColumn03Null())
                {
                    managerName = global::AmaCore.TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                }

                string managerOrganization = global::App.Resources.StringTable.aGL();
                if (!manager.IsColumn25Null() && !string.IsNullOrEmpty(manager.Column25))
                {
                    managerOrganization = manager.Column25;
                }

                string managerCode = global::App.Resources.StringTable.anr();
                if (!manager.IsColumn30Null())
                {
                    managerCode = manager.Column30;
                }

                string managerAddress = global::App.Resources.StringTable.aGL();
                if (!manager.IsColumn31Null())
                {
                    managerAddress = global::DataSync.ProcedureService.FormatSplitName(manager.Column31);
                }

                string managerNumber = global::App.Resources.StringTable.anr();
                if (!manager.IsColumn10Null())
                {
                    managerNumber = manager.Column10;
                }

                string organizationName = global::App.Resources.StringTable.anr();
                if (!manager.IsColumn16Null() && !string.IsNullOrEmpty(manager.Column16))
                {
                    organizationName = global::DataAccess.DebtorRepository2.A(manager.Column16, global::OBVEVO.Domain.Declension.Padezh.Genitive);
                }

                string organizationCode = global::App.Resources.StringTable.anr();
                if (!manager.IsColumn20Null())
                {
                    organizationCode = manager.Column20;
                }

                string organizationNumber = global::App.Resources.StringTable.anr();
                if (!manager.IsColumn19Null())
                {
                    organizationNumber = manager.Column19;
                }

                string organizationAddress = global::App.Resources.StringTable.aGL();
                if (!manager.IsColumn18Null())
                {
                    organizationAddress = manager.Column18;
                }

                // The contact value prefers procedure.aP when it is non-empty, then Column41 when
                // it is not null, then anr.
                string managerContact = global::App.Resources.StringTable.anr();
                if (!string.IsNullOrEmpty(procedure.aP))
                {
                    managerContact = procedure.aP;
                }
                else if (!manager.IsColumn41Null())
                {
                    managerContact = manager.Column41;
                }

                text.AppendFormat(global::App.Resources.StringTable.baF(), managerName, managerCode, managerAddress, managerOrganization, managerContact, managerNumber);
                // After baF only the fax and mobile fields are appended, and only with non-null
                // settings; this notice does not read the telephone and e-mail flags.
                if (settings != null)
                {
                    if (settings.ShowFaxAU)
                    {
                        TextExtensions.AppendSeparated(text, MessageTextFormatter.FormatSecondField(manager));
                    }

                    if (settings.ShowMobilePhoneAU)
                    {
                        TextExtensions.AppendSeparated(text, MessageTextFormatter.FormatThirdField(manager));
                    }
                }

                // The closing is baf with the organization values and the debtor name, then baG
                // and the caller's closingText, then the decree text when settings is given and
                // asks for it.
                text.AppendFormat(global::App.Resources.StringTable.baf(), organizationName, organizationCode, organizationNumber, organizationAddress, debtorName); text.Append(global::App.Resources.StringTable.baG()); text.Append(closingText);
                if (settings != null && settings.ShowDateNextCourtHearing)
                {
                    text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
                }
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds a short notice: the header, two line breaks, bag with debtor.B, the baH text, and
        /// optionally the decree text without a court row. MessageKind h selects this builder.
        /// </summary>
        private static string BuildShortNotice(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            text.AppendFormat(global::App.Resources.StringTable.bag(), debtor.B);
            text.Append(global::App.Resources.StringTable.baH());
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Uses the same layout as BuildShortNotice but with the bah format and the baI text;
        /// MessageKind e selects it.
        /// </summary>
        private static string BuildShortNoticeAlt(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            text.AppendLine().AppendLine();
            text.AppendFormat(global::App.Resources.StringTable.bah(), debtor.B);
            text.Append(global::App.Resources.StringTable.baI());
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Formats one subsidiary claim for BuildSubsidiaryMessage. It holds the claim date from
        /// ДатаТребований (aOy when missing), then the nominative document text with the court
        /// name, then the ПривлечённыеЛица value. Next comes the debtor name, with baK added when
        /// НесколькоПривлекаемыхЛиц is true. It ends with the amount through bal, or the baL text
        /// when СуммаТребований has no value.
        /// </summary>
        private static string FormatSubsidiaryClaim(global::OBVEVO.Domain.Procedures.SubsidiaryInfo info, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, string courtName, string debtorName)
        {
            StringBuilder text = new StringBuilder();
            text.AppendFormat(global::App.Resources.StringTable.bai(), !info.ДатаТребований.HasValue ? global::App.Resources.StringTable.aOy() : info.ДатаТребований.Value.ToShortDateString());
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Nominative, false, false, true);
            text.AppendFormat(global::App.Resources.StringTable.baJ(), documentText, courtName);
            text.AppendFormat(global::App.Resources.StringTable.baj(), info.ПривлечённыеЛица);
            string pluralText = info.НесколькоПривлекаемыхЛиц ? global::App.Resources.StringTable.baK() : string.Empty;
            text.AppendFormat(global::App.Resources.StringTable.bak(), pluralText, debtorName);
            if (!info.СуммаТребований.HasValue)
            {
                text.AppendFormat(global::App.Resources.StringTable.baL());
            }
            else
            {
                text.AppendFormat(global::App.Resources.StringTable.bal(), info.СуммаТребований.Value);
            }

            return text.ToString();
        }
        /// <summary>
        /// Formats one claim result by comparing Результат with three resource texts, baM, BEm and
        /// bam; any other value, including null, takes the last branch. The first three branches
        /// open with baN and the court name, the last with baS. All four share the date (aOy when
        /// missing), procedure.f, and the accusative document text with ПривлечённыеЛица. The baM,
        /// bam and last branches add the amount through CachedString973 and bap when
        /// СуммаТребований has a value, with baQ when НесколькоПривлекаемыхЛиц is true.
        /// </summary>
        private static string FormatSubsidiaryResult(global::OBVEVO.Domain.Procedures.SubsidiaryInfo info, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, string courtName)
        {
            StringBuilder text = new StringBuilder();
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Accusative, false, false, true);
            string result = info.Результат;
            if (result == global::App.Resources.StringTable.baM())
            {
                text.AppendFormat(global::App.Resources.StringTable.baN(), courtName);
                text.AppendFormat(global::App.Resources.StringTable.ban(), info.ДатаТребований.HasValue ? info.ДатаТребований.Value.ToShortDateString() : global::App.Resources.StringTable.aOy());
                text.AppendFormat(global::App.Resources.StringTable.baO(), procedure.f);
                text.AppendFormat(global::App.Resources.StringTable.bao(), documentText, info.ПривлечённыеЛица);
                text.AppendFormat(global::App.Resources.StringTable.baP());
                if (info.СуммаТребований.HasValue)
                {
                    string pluralText = info.НесколькоПривлекаемыхЛиц ? global::App.Resources.StringTable.baQ() : string.Empty;
                    text.AppendFormat(global::App.Resources.StringTable.bap(), string.Format(global::App.Resources.StringTable.CachedString973(), info.СуммаТребований), pluralText);
                }
            }
            else if (result == global::App.Resources.StringTable.BEm())
            {
                // The BEm branch uses baq and baR and never shows an amount, even when
                // СуммаТребований has a value.
                text.AppendFormat(global::App.Resources.StringTable.baN(), courtName);
                text.AppendFormat(global::App.Resources.StringTable.ban(), info.ДатаТребований.HasValue ? info.ДатаТребований.Value.ToShortDateString() : global::App.Resources.StringTable.aOy());
                text.AppendFormat(global::App.Resources.StringTable.baO(), procedure.f);
                text.AppendFormat(global::App.Resources.StringTable.baq(), documentText, info.ПривлечённыеЛица);
                text.AppendFormat(global::App.Resources.StringTable.baR());
            }
            else if (result == global::App.Resources.StringTable.bam())
            {
                text.AppendFormat(global::App.Resources.StringTable.baN(), courtName);
                text.AppendFormat(global::App.Resources.StringTable.ban(), info.ДатаТребований.HasValue ? info.ДатаТребований.Value.ToShortDateString() : global::App.Resources.StringTable.aOy());
                text.AppendFormat(global::App.Resources.StringTable.baO(), procedure.f);
                text.AppendFormat(global::App.Resources.StringTable.bao(), documentText, info.ПривлечённыеЛица);
                text.AppendFormat(global::App.Resources.StringTable.bar());
                if (info.СуммаТребований.HasValue)
                {
                    string pluralText = info.НесколькоПривлекаемыхЛиц ? global::App.Resources.StringTable.baQ() : string.Empty;
                    text.AppendFormat(global::App.Resources.StringTable.bap(), string.Format(global::App.Resources.StringTable.CachedString973(), info.СуммаТребований), pluralText);
                }
            }
            else
            {
                // The fallback branch repeats the result text itself, wrapped in Rw, inside bas.
                // An empty or null Результат leaves that slot empty.
                text.AppendFormat(global::App.Resources.StringTable.baS(), courtName);
                text.AppendFormat(global::App.Resources.StringTable.ban(), info.ДатаТребований.HasValue ? info.ДатаТребований.Value.ToShortDateString() : global::App.Resources.StringTable.aOy());
                text.AppendFormat(global::App.Resources.StringTable.baO(), procedure.f);
                text.AppendFormat(global::App.Resources.StringTable.bao(), documentText, info.ПривлечённыеЛица);
                text.AppendFormat(global::App.Resources.StringTable.bas(), string.IsNullOrEmpty(info.Результат) ? string.Empty : string.Format(global::App.Resources.StringTable.Rw(), info.Результат));
                if (info.СуммаТребований.HasValue)
                {
                    string pluralText = info.НесколькоПривлекаемыхЛиц ? global::App.Resources.StringTable.baQ() : string.Empty;
                    text.AppendFormat(global::App.Resources.StringTable.bap(), string.Format(global::App.Resources.StringTable.CachedString973(), info.СуммаТребований), pluralText);
                }
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the claim text for BuildSubsidiaryFullMessage. Like the fallback branch of
        /// FormatSubsidiaryResult, it opens with baS, the date and procedure.f. It then names the
        /// persons through baT and the debtor through bat, and adds the amount only when one is
        /// present.
        /// </summary>
        private static string FormatSubsidiaryClaimFull(global::OBVEVO.Domain.Procedures.SubsidiaryInfo info, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, string courtName, string debtorName)
        {
            StringBuilder text = new StringBuilder();
            text.AppendFormat(global::App.Resources.StringTable.baS(), courtName);
            text.AppendFormat(global::App.Resources.StringTable.ban(), info.ДатаТребований.HasValue ? info.ДатаТребований.Value.ToShortDateString() : global::App.Resources.StringTable.aOy());
            text.AppendFormat(global::App.Resources.StringTable.baO(), procedure.f);
            text.AppendFormat(global::App.Resources.StringTable.baT(), info.ПривлечённыеЛица);
            text.AppendFormat(global::App.Resources.StringTable.bat(), debtorName);
            if (info.СуммаТребований.HasValue)
            {
                string pluralText = info.НесколькоПривлекаемыхЛиц ? global::App.Resources.StringTable.baQ() : string.Empty;
                text.AppendFormat(global::App.Resources.StringTable.bap(), string.Format(global::App.Resources.StringTable.CachedString973(), info.СуммаТребований), pluralText);
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the subsidiary claim message: the header, then one FormatSubsidiaryClaim block
        /// per entry, separated by two line breaks. An empty list gives a single baU line with the
        /// ablative document text and the court name instead. The court name is the first court's b
        /// text without declension, unlike in the other two subsidiary builders. subsidiaries must
        /// not be null, since Any is called on it.
        /// </summary>
        public static string BuildSubsidiaryMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, List<global::OBVEVO.Domain.Procedures.SubsidiaryInfo> subsidiaries)
        {
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Ablative, false, false, true);
            string courtName = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0].b;
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            if (subsidiaries.Any())
            {
                // The debtor name is computed once for all entries. It is the formatted person
                // name for individuals, with w, X and x each emptied when its check returns true,
                // and debtor.B otherwise.
                string debtorName = isIndividual ?
                    global::AmaCore.TextUtils.FormatPersonName(

                    debtor.bg() ? string.Empty : debtor.w, debtor.bh() ?
                    string.Empty : debtor.X, debtor.bi() ? string.Empty : debtor.x) : debtor.B;

                foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info in subsidiaries)
                {
                    text.AppendLine().AppendLine(); text.Append(FormatSubsidiaryClaim(info, procedure, courtName, debtorName));
                }
            }
            else
            {
                text.AppendLine(); text.AppendFormat(global::App.Resources.StringTable.baU(), documentText, courtName);
            }

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds subsidiary results grouped by outcome. Entries whose Результат equals baM come
        /// first, then BEm, then bam, then all others, and each group keeps the list's order.
        /// Example: results bam, baM, other, BEm print in the order baM, BEm, bam, other. An empty
        /// list adds nothing after the header. The court name is the first court's b text in the
        /// genitive.
        /// </summary>
        public static string BuildSubsidiaryGroupsMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, List<global::OBVEVO.Domain.Procedures.SubsidiaryInfo> subsidiaries)
        {
            StringBuilder text = new StringBuilder();
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            string rawCourtName = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0].b;
            string courtName = global::AmaCore.TextUtils.DeclinePhrase(rawCourtName, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo approved in subsidiaries.Where(
                (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info) =>

                info.Результат == global::App.Resources.StringTable.baM()))
            {
                text.AppendLine().AppendLine(); text.AppendFormat(FormatSubsidiaryResult(approved, procedure, courtName));
            }

            foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo partiallyApproved in subsidiaries.Where(
                (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info) =>

                info.Результат == global::App.Resources.StringTable.BEm()))
            {
                text.AppendLine().AppendLine(); text.AppendFormat(FormatSubsidiaryResult(partiallyApproved, procedure, courtName));
            }

            foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo rejected in subsidiaries.Where(
                (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info) =>

                info.Результат == global::App.Resources.StringTable.bam()))
            {
                text.AppendLine().AppendLine(); text.AppendFormat(FormatSubsidiaryResult(rejected, procedure, courtName));
            }

            // This last filter takes every entry that matches none of the three texts, so each
            // entry appears in at least one group.
            foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo other in subsidiaries.Where(
                (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info) =>

                info.Результат != global::App.Resources.StringTable.baM() && info.Результат != global::App.Resources.StringTable.BEm()
                && info.Результат != global::App.Resources.StringTable.bam()))
            {
                text.AppendLine().AppendLine(); text.AppendFormat(FormatSubsidiaryResult(other, procedure, courtName));
            }

            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Builds the full subsidiary message: the header, then one FormatSubsidiaryClaimFull block
        /// per entry, or the bau line with the court, procedure.f and debtor.B when the list is
        /// empty. A fixed sequence of blocks follows, each after two line breaks: baV with
        /// debtor.B, bav, baW, baw, baX, bax with the nominative document text, baY, and finally
        /// baZ with a manager title.
        /// </summary>
        public static string BuildSubsidiaryFullMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, List<global::OBVEVO.Domain.Procedures.SubsidiaryInfo> subsidiaries)
        {
            StringBuilder text = new StringBuilder();
            bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
            string documentText = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, global::OBVEVO.Domain.Declension.Padezh.Nominative, false, false, true);
            text.Append(BuildMessage(settings, procedure, debtor, manager));
            string courtName = global::AmaCore.TextUtils.DeclinePhrase(global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            if (subsidiaries.Any())
            {
                string debtorName = string.Empty;
                if (isIndividual)
                {
                    debtorName = global::AmaCore.TextUtils.FormatPersonName(debtor.bg() ? string.Empty : debtor.w, debtor.bh() ? string.Empty : debtor.X, debtor.bi() ? string.Empty : debtor.x);
                }
                else
                {
                    debtorName = debtor.B;
                }

                foreach (global::OBVEVO.Domain.Procedures.SubsidiaryInfo info in subsidiaries)
                {
                    text.AppendLine().AppendLine(); text.Append(FormatSubsidiaryClaimFull(info, procedure, courtName, debtorName));
                }
            }
            else
            {
                text.AppendFormat(global::App.Resources.StringTable.bau(), courtName, procedure.f, debtor.B);
            }

            text.AppendLine().AppendLine(); text.AppendFormat(global::App.Resources.StringTable.baV(), debtor.B);
            text.AppendLine().AppendLine(); text.Append(global::App.Resources.StringTable.bav());
            text.AppendLine().AppendLine(); text.Append(global::App.Resources.StringTable.baW());
            text.AppendLine().AppendLine(); text.Append(global::App.Resources.StringTable.baw());
            text.AppendLine().AppendLine(); text.Append(global::App.Resources.StringTable.baX());
            text.AppendLine().AppendLine(); text.AppendFormat(global::App.Resources.StringTable.bax(), documentText);
            text.AppendLine().AppendLine(); text.Append(global::App.Resources.StringTable.baY());
            text.AppendLine().AppendLine();
            // The manager title is the first non-empty value among Column25, the joined Column07,
            // Column06, Column08 and Column09, and the bay text.
            string managerTitle = manager.IsColumn25Null() ? string.Empty : manager.Column25;
            if (string.IsNullOrEmpty(managerTitle))
            {
                managerTitle = global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Standard);
            }

            if (string.IsNullOrEmpty(managerTitle))
            {
                managerTitle = global::App.Resources.StringTable.bay();
            }

            text.AppendFormat(global::App.Resources.StringTable.baZ(), managerTitle);
            if (settings.ShowDateNextCourtHearing)
            {
                text.AppendLine().AppendLine(); text.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
            }

            return text.ToString();
        }
        /// <summary>
        /// Public entry for the finish text with an explicit finish model, which BuildMessageByType
        /// never supplies.
        /// </summary>
        public static string BuildResolutionMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            return BuildFinishMessage(settings, procedure, manager, debtor, finish);
        }
        /// <summary>
        /// Public entry for the completion text with a finish model, so the act title, dates and
        /// court name come from that model.
        /// </summary>
        public static string BuildCourtMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            return BuildCompletionMessage(settings, procedure, manager, debtor, finish);
        }
        /// <summary>
        /// Public entry for the discharge-denied text. The model takes effect only for kinds F and
        /// e with ReleaseType NotAccepted.
        /// </summary>
        public static string BuildCourtDecisionMessage(global::OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager, global::DataSync.DebtorTable.DebtorRow debtor, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            return BuildDischargeDeniedMessage(settings, procedure, manager, debtor, finish);
        }
        /// <summary>
        /// The act title is avp only when a finish model is given and its CourtAct is Resolution. A
        /// null model or any other act gives avo.
        /// </summary>
        private static string GetCourtActTitle(global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            string title = global::App.Resources.StringTable.avo();
            if (finish != null && finish.CourtAct == global::OBVEVO.Domain.ManagerProcedure.CourtAct.Resolution)
            {
                title = global::App.Resources.StringTable.avp();
            }

            return title;
        }
        /// <summary>
        /// Builds the act dates from the finish model, formatting each with the ci pattern; a date
        /// equal to its type's default counts as unset. Both dates set gives baz with the court
        /// date, then the resolution date. Only the court date set gives that date alone. Only the
        /// resolution date set gives bBA around it. Neither set, or a null model, gives aOQ.
        /// </summary>
        private static string GetCourtActDates(global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            string dates = global::App.Resources.StringTable.aOQ();
            if (finish != null)
            {
                if (finish.CourtDate != default && finish.ResolutionDate != default)
                {
                    dates = string.Format(global::App.Resources.StringTable.baz(), finish.CourtDate.ToString(global::App.Resources.StringTable.ci()), finish.ResolutionDate.ToString(global::App.Resources.StringTable.ci()));
                }
                else if (finish.CourtDate != default)
                {
                    dates = finish.CourtDate.ToString(global::App.Resources.StringTable.ci());
                }
                else if (finish.ResolutionDate != default)
                {
                    dates = string.Format(global::App.Resources.StringTable.bBA(), finish.ResolutionDate.ToString(global::App.Resources.StringTable.ci()));
                }
            }

            return dates;
        }
        /// <summary>
        /// Returns the court name in the genitive. With no finish model it is the first court's b
        /// text when courts.A.ab is above zero, and anr otherwise. With a model it is always the
        /// model's CourtName, even when the lookup found a court, and courts is not read.
        /// </summary>
        private static string GetCourtName(global::CreditorRegistry.BankContactCollection courts, global::OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel finish)
        {
            string courtName = global::App.Resources.StringTable.anr();
            if (finish == null && courts.A.ab > 0)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(courts.A[0].b, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            else if (finish != null)
            {
                courtName = global::AmaCore.TextUtils.DeclinePhrase(finish.CourtName, global::OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            return courtName;
        }
    }
}
