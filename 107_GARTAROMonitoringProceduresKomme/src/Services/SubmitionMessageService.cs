/*
 * Builds the Russian text of bankruptcy-procedure announcements from a SubmitionMessageInfo, with
 * one public method for each procedure kind: observation, competitive proceedings, absent debtor,
 * external management, debt restructuring and property sale. Each method appends sentences to a
 * StringBuilder in a fixed order. First comes the court act that opened the procedure and the
 * debtor's identity, then the manager-approval clause from GetManagerAssignanceText followed by
 * the manager's details and membership, and last the claim deadline (where used), the
 * correspondence address and the hearing. The only shared state is the injected decliner, so the
 * methods do not depend on each other and may be called in any order.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.NameDeclension.Core.Interfaces;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.Procedures;
using System;
using System.Text;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Services
{
    /// <summary>
    /// Сервис для формирования текста для сообщений.
    /// </summary>
    public class SubmitionMessageService : ISubmitionMessageService
    {
        /// <summary>
        /// Placeholder printed by ValueOrSpace(string) for a missing text value, so a gap stays
        /// visible in the message instead of vanishing.
        /// </summary>
        private const string SPACE_10 = "__________";
        /// <summary>
        /// Placeholder printed by the DateTime overloads of ValueOrSpace when a date is missing; it
        /// has the same shape as a short date.
        /// </summary>
        private const string SPACE_DATE = "__.__.____";
        /// <summary>
        /// Placeholder printed by ValueOrSpace(TimeSpan) for a zero time.
        /// </summary>
        private const string SPACE_TIME = "__:__";

        /// <summary>
        /// Decliner used to turn court names, membership names, manager titles and the debtor's
        /// name into the grammatical cases the sentences need.
        /// </summary>
        private readonly IDecliner<Declension<string>> _decliner;

        /// <summary>
        /// Конструктор.
        /// </summary>
        public SubmitionMessageService(IDecliner<Declension<string>> decliner)
        {
            // Stored without a null check; every message method calls the decliner, so a null here
            // fails on first use.
            _decliner = decliner;
        }

        /// <inheritdoc/>
        public string GetMessageForN(SubmitionMessageInfo info)
        {
            // Observation message: a single paragraph built by appending, with no line breaks.
            StringBuilder mes = new StringBuilder();

            // Ablative noun for the opening act ("Решением", "Определением" or "Постановлением");
            // an unmapped act type yields an empty string.
            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            // A resolution names its own court (BeginFoundationCourt); decisions and rulings are
            // credited to the case court CourtName. Either name is put into the genitive to follow
            // the act noun.
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            // Produces e.g. "Определением <court in genitive> от <start date> "; any missing piece
            // becomes a placeholder from ValueOrSpace.
            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            // The operative-part date is added only when present and not the default DateTime, so
            // an unset nullable and a zeroed value both skip the clause.
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            // Only the observation text uses "в отношении" before the debtor name; the other
            // methods put the name straight after the case number.
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " в отношении " + ValueOrSpace(info.DebtorName) + " (");
            // OGRN is optional and is left out completely when blank, unlike INN, which always
            // prints and falls back to a placeholder.
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN)) { mes.Append("ОГРН " + info.DebtorOGRN + ", ");  }
            mes.Append("ИНН " + ValueOrSpace(info.DebtorINN) + ", " + ValueOrSpace(info.RegisterAddres) + ") введена процедура наблюдения. ");
            // The clause returned ends with "утвержден ", so the manager name appended next
            // completes that sentence; these two appends must stay together and in this order.
            string assignee = GetManagerAssignanceText(info, ProcedureType.Наблюдение);
            mes.Append(assignee);
            // Genitive of the membership name, needed after "член" in the next append.
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // Observation addresses the temporary manager; each method uses the manager title that
            // matches its procedure here.
            mes.Append("Адрес для заявления кредиторами требований и направления корреспонденции временному управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            // The hearing sentence is chosen by comparing the whole CourtDate to default. A date
            // whose time is midnight still counts as set and prints "00:00", formatted through the
            // TimeSpan "hh\:mm" pattern (e.g. 14h30m gives "14:30").
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0} в {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        /// <inheritdoc/>
        public string GetMessageForKp(SubmitionMessageInfo info)
        {
            // Competitive-proceedings message; same skeleton as the observation one, plus a
            // register-closing sentence.
            StringBuilder mes = new StringBuilder();

            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            // Same court choice as in every message: BeginFoundationCourt for a resolution,
            // CourtName otherwise.
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            // Here the debtor name follows the case number directly, and the sentence goes on to
            // say the debtor is declared bankrupt.
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " " + ValueOrSpace(info.DebtorName) + " (");
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN)) { mes.Append("ОГРН " + info.DebtorOGRN + ", "); }
            mes.Append("ИНН " + ValueOrSpace(info.DebtorINN) + ", " + ValueOrSpace(info.RegisterAddres) + ") признано несостоятельным (банкротом), открыто конкурсное производство. ");
            // Competitive proceedings and absent debtor share the title "Конкурсный управляющий"
            // in GetManagerAssignanceText.
            string assignee = GetManagerAssignanceText(info, ProcedureType.Конкурсное_Производство);
            mes.Append(assignee);
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // An explicit closing date is printed when set. Otherwise the text states the fixed
            // two-month period counted from publication, so no placeholder appears in this
            // sentence.
            if (info.CloseDate.HasValue && info.CloseDate.Value != default)
                mes.Append("Реестр требований кредиторов подлежит закрытию " + info.CloseDate.Value.ToShortDateString() + ". ");
            else
                mes.Append("Реестр требований кредиторов подлежит закрытию по истечении двух месяцев с даты опубликования настоящего объявления. ");
            // Correspondence goes to the competitive manager, matching the title used in the
            // approval clause.
            mes.Append("Адрес для заявления кредиторами требований и направления корреспонденции конкурсному управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0} в {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        /// <inheritdoc/>
        public string GetMessageForOd(SubmitionMessageInfo info)
        {
            // Absent-debtor message: identical to GetMessageForKp except for the procedure wording
            // and the ProcedureType passed for the manager clause.
            StringBuilder mes = new StringBuilder();

            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " " + ValueOrSpace(info.DebtorName) + " (");
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN)) { mes.Append("ОГРН " + info.DebtorOGRN + ", "); }
            // This sentence adds the simplified absent-debtor wording to the bankruptcy
            // declaration.
            mes.Append("ИНН " + ValueOrSpace(info.DebtorINN) + ", " + ValueOrSpace(info.RegisterAddres) + ") признано несостоятельным (банкротом), открыто конкурсное производство по упрощенной процедуре отсутствующего должника. ");
            string assignee = GetManagerAssignanceText(info, ProcedureType.Отсутствующий_Должник);
            mes.Append(assignee);
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // Same rule as in the competitive-proceedings text: a set CloseDate is printed,
            // otherwise the two-month wording is used.
            if (info.CloseDate.HasValue && info.CloseDate.Value != default)
                mes.Append("Реестр требований кредиторов подлежит закрытию " + info.CloseDate.Value.ToShortDateString() + ". ");
            else
                mes.Append("Реестр требований кредиторов подлежит закрытию по истечении двух месяцев с даты опубликования настоящего объявления. ");
            mes.Append("Адрес для заявления кредиторами требований и направления корреспонденции конкурсному управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}  в  {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        /// <inheritdoc/>
        public string GetMessageForVU(SubmitionMessageInfo info)
        {
            // External-management message; like the observation one, it has no register-closing
            // sentence.
            StringBuilder mes = new StringBuilder();

            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " " + ValueOrSpace(info.DebtorName) + " (");
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN)) { mes.Append("ОГРН " + info.DebtorOGRN + ", "); }
            // States that external management was introduced; the debtor part before it matches
            // the other legal-entity messages.
            mes.Append("ИНН " + ValueOrSpace(info.DebtorINN) + ", " + ValueOrSpace(info.RegisterAddres) + ") введена процедура внешнего управления. ");
            // Selects "Внешний управляющий" as the title to decline in the approval clause.
            string assignee = GetManagerAssignanceText(info, ProcedureType.Внешнее_Управление);
            mes.Append(assignee);
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // Correspondence goes to the external manager.
            mes.Append("Адрес для заявления кредиторами требований и направления корреспонденции внешнему управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}  в  {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        /// <inheritdoc/>
        public string GetMessageForRD(SubmitionMessageInfo info)
        {
            // Debt-restructuring message for a citizen debtor, with personal details in place of
            // the company identifiers.
            StringBuilder mes = new StringBuilder();

            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            // The debtor's full name is declined into the genitive to follow "заявление о
            // признании банкротом". A stored declension id takes priority over declining the raw
            // name, with sex taken from DebtorSex.
            string fio = GetDeclinedFIO(info.DebtorName, info.DebtorDeclensionId, info.DebtorSex == Sex.Women).Genitive;
            // Birth date and place, SNILS and INN always print, falling back to placeholders when
            // empty.
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " заявление о признании банкротом " + ValueOrSpace(fio) + " (дата/место рождения: " + ValueOrSpace(info.DateBirth) + ", " +
                ValueOrSpace(info.PlaceBirth) + ", СНИЛС " + ValueOrSpace(info.DebtorSNILS) +
                ", ИНН " + ValueOrSpace(info.DebtorINN) + ", ");
            // For a citizen the optional number is labelled ОГРНИП (registration number of an
            // individual entrepreneur) and is omitted when blank.
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN))
                mes.Append("ОГРНИП " + info.DebtorOGRN + ", ");
            mes.Append("адрес регистрации: " + ValueOrSpace(info.RegisterAddres));
            // A previous-names phrase is appended verbatim after a comma, and only when non-empty;
            // it is not passed through ValueOrSpace.
            if (!String.IsNullOrEmpty(info.PreviousFiosFormulation)) mes.Append(", " + info.PreviousFiosFormulation);
            mes.Append(") признано обоснованным и введена процедура реструктуризации долгов гражданина. ");
            // Restructuring and property sale both get "Финансовый управляющий".
            string assignee = GetManagerAssignanceText(info, ProcedureType.Реструктуризация_Долгов);
            mes.Append(assignee);
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // Restructuring states the last day for accepting claims ("по <date>") instead of a
            // register-closing date, with the same two-month fallback when CloseDate is unset or
            // default.
            if (info.CloseDate.HasValue && info.CloseDate.Value != default)
                mes.Append("Для целей включения в реестр требований кредиторов и участия в первом собрании кредиторов требования принимаются по " + info.CloseDate.Value.ToShortDateString() + ". ");
            else
                mes.Append("Для целей включения в реестр требований кредиторов и участия в первом собрании кредиторов требования принимаются в течение двух месяцев с даты опубликования настоящего объявления. ");
            // Correspondence goes to the financial manager.
            mes.Append("Адрес для заявления кредиторами требований и направления корреспонденции финансовому управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0} в {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        /// <inheritdoc/>
        public string GetMessageForRiUd(SubmitionMessageInfo info)
        {
            // Property-sale message for a citizen debtor, which adds a deceased-debtor case and
            // gender agreement.
            StringBuilder mes = new StringBuilder();

            string foundationType = GetFoundationTextAblative(info.BeginFoundationType);
            string foundationCourt = default;
            if (info.BeginFoundationType == DocumentOnInproductionProcedure.Resolution)
                foundationCourt = _decliner.GetDeclension(info.BeginFoundationCourt).Genitive;
            else
                foundationCourt = _decliner.GetDeclension(info.CourtName).Genitive;

            mes.Append($"{foundationType} {ValueOrSpace(foundationCourt)} от {ValueOrSpace(info.ProcedureStart)} ");
            if (info.ProcedureStartResolute.HasValue && info.ProcedureStartResolute.Value != default)
                mes.Append("(резолютивная часть объявлена " + ValueOrSpace(info.ProcedureStartResolute) + ") ");
            // Unlike restructuring, the name is used in the nominative because the debtor is the
            // subject of "признан(а) несостоятельным(ой)".
            string fio = GetDeclinedFIO(info.DebtorName, info.DebtorDeclensionId, info.DebtorSex == Sex.Women).Nominative;
            mes.Append("по делу № " + ValueOrSpace(info.CaseNumber) + " " + ValueOrSpace(fio) + " (дата/место рождения: " + ValueOrSpace(info.DateBirth) + ", " +
                ValueOrSpace(info.PlaceBirth) + ", СНИЛС " + ValueOrSpace(info.DebtorSNILS) +
                ", ИНН " + ValueOrSpace(info.DebtorINN) + ", ");
            if (!String.IsNullOrWhiteSpace(info.DebtorOGRN))
                mes.Append("ОГРНИП " + info.DebtorOGRN + ", ");
            // When the debtor was deregistered because of death, the fixed death wording replaces
            // the address and RegisterAddres is ignored.
            if (info.IsDeregisteredDueDeath)
                mes.Append("адрес регистрации: снят с регистрации в связи со смертью");
            else
                mes.Append("адрес регистрации: " + ValueOrSpace(info.RegisterAddres));
            if (!String.IsNullOrEmpty(info.PreviousFiosFormulation)) mes.Append(", " + info.PreviousFiosFormulation);
            // The participle and adjective agree with the debtor's sex: only Sex.Women gets the
            // feminine forms, and every other value gets the masculine ones.
            if (info.DebtorSex == Sex.Women)
                mes.Append(") признана несостоятельной ");
            else
                mes.Append(") признан несостоятельным ");
            mes.Append("(банкротом) и введена процедура реализации имущества гражданина. ");
            // The approval clause uses the financial-manager title, as in restructuring.
            string assignee = GetManagerAssignanceText(info, ProcedureType.Реализация_Имущества);
            mes.Append(assignee);
            string membership = _decliner.GetDeclension(info.MembershipName).Genitive;
            mes.Append(ValueOrSpace(info.ManagerName) +
                       " (ИНН " + ValueOrSpace(info.ManagerINN) +
                       ", СНИЛС " + ValueOrSpace(info.ManagerSNILS) + ") - член " +
                       ValueOrSpace(membership) + " (ОГРН " +
                       ValueOrSpace(info.MembershipOGRN) +
                       ", ИНН " + ValueOrSpace(info.MembershipINN) + ", адрес: " +
                       ValueOrSpace(info.MembershipAddress) + "). ");
            // Register-closing sentence, with the same CloseDate rule as in the
            // competitive-proceedings text.
            if (info.CloseDate.HasValue && info.CloseDate.Value != default)
                mes.Append("Реестр требований кредиторов подлежит закрытию " + info.CloseDate.Value.ToShortDateString() + ". ");
            else
                mes.Append("Реестр требований кредиторов подлежит закрытию по истечении двух месяцев с даты опубликования настоящего объявления. ");
            // Only in this message does the address sentence omit creditors' claims and mention
            // correspondence alone.
            mes.Append("Адрес для направления корреспонденции финансовому управляющему: " +
                       ValueOrSpace(info.CorrespondenceAddres) + ". ");
            if (info.CourtDate != default)
                mes.Append(string.Format("Судебное заседание по рассмотрению дела о банкротстве назначено на {0}  в  {1:hh\\:mm} по адресу: {2}.",
                    info.CourtDate.ToShortDateString(), info.CourtDate.TimeOfDay, ValueOrSpace(info.CourtAddres)));
            else
                mes.Append("Судебное заседание по рассмотрению дела о банкротстве не назначено.");

            return mes.ToString();
        }

        #region Private methods

        /// <summary>
        /// Получить текст для документа на определенное основание данного типа в творительном падеже.
        /// </summary>
        /// <param name="beginFoundationType"></param>
        /// <returns></returns>
        private string GetFoundationTextAblative(DocumentOnInproductionProcedure beginFoundationType)
        {
            string textType = String.Empty;
            switch (beginFoundationType)
            {
                case DocumentOnInproductionProcedure.Solution:
                    textType = "Решением";
                    break;
                case DocumentOnInproductionProcedure.Definition:
                    textType = "Определением";
                    break;
                case DocumentOnInproductionProcedure.Resolution:
                    textType = "Постановлением";
                    break;
                default: break;
            }

            return textType;
        }

        /// <summary>
        /// Склонение ФИО.
        /// </summary>
        /// <param name="name">фио в именительном падеже.</param>
        /// <param name="declensionId">Id склонения.</param>
        /// <param name="isWomen">пол.</param>
        /// <returns></returns>
        private Declension<string> GetDeclinedFIO(string name, Guid declensionId, bool isWomen)
        {
            Declension<string> declension = null;
            if (declensionId != Guid.Empty)
                declension = _decliner.GetDeclension(declensionId, false);
            else
                declension = _decliner.GetDeclension(name, false, true, isWomen, false);
            return declension;
        }

        /// <summary>
        /// Builds the opening of the manager-approval sentence and leaves it ending in "утвержден
        /// ", ready for the manager name. The title is picked by procedure kind and declined:
        /// Ablative after "утвержден" for a regular manager, Genitive after "Исполняющим
        /// обязанности" for an acting one. When the assignment date equals the procedure start, the
        /// clause continues the same sentence with a capital letter; otherwise a separate act,
        /// court, date and case number come first and the title is lowercased.
        /// </summary>
        private string GetManagerAssignanceText(SubmitionMessageInfo info, ProcedureType procedureType)
        {
            string text = null;
            // Both citizen procedures share one title, and so do the two competitive-proceedings
            // kinds; an unlisted type leaves text null before it is declined.
            switch (procedureType)
            {
                case ProcedureType.Наблюдение:
                    text = "Временный управляющий";
                    break;
                case ProcedureType.Конкурсное_Производство:
                case ProcedureType.Отсутствующий_Должник:
                    text = $"Конкурсный управляющий";
                    break;
                case ProcedureType.Внешнее_Управление:
                    text = $"Внешний управляющий";
                    break;
                case ProcedureType.Реструктуризация_Долгов:
                case ProcedureType.Реализация_Имущества:
                    text = $"Финансовый управляющий";
                    break;
                default:
                    break;
            }
            StringBuilder sb = new StringBuilder();
            Declension<string> manageType = _decliner.GetDeclension(text, false);
            // Same date as the procedure start means the opening act also approved the manager, so
            // no second act is cited. For example, with an ablative of "Временным управляющим" and
            // IsActing false, the result is "Временным управляющим утвержден ".
            if (info.IsProcedureStartEqualsManagerAssign)
            {
                if (info.IsActing)
                    sb.Append($"Исполняющим обязанности {manageType.Genitive.ToLower()} утвержден ");
                else
                    sb.Append($"{manageType.Ablative} утвержден ");
            }
            else
            {
                // The court for the approving act follows the same rule as for the opening act: a
                // resolution names AssignFoundationCourt, and anything else names CourtName.
                string courType = null;
                if (info.AssignFoundtaionType == DocumentOnInproductionProcedure.Resolution)
                    courType = _decliner.GetDeclension(info.AssignFoundationCourt).Genitive;
                else
                    courType = _decliner.GetDeclension(info.CourtName).Genitive;

                string foundationType = GetFoundationTextAblative(info.AssignFoundtaionType);
                // ManagerAssign and CaseNumber are written raw here rather than through
                // ValueOrSpace, so a default date prints its actual short-date text and a null
                // case number prints nothing.
                sb.Append($"{foundationType} {courType} от {info.ManagerAssign.ToShortDateString()} ");
                // The operative-part date of the approving act is added only when it is set and
                // not the default value.
                if (info.ManagerAssignResolute.HasValue && info.ManagerAssignResolute.Value != default)
                    sb.Append("(резолютивная часть объявлена " + info.ManagerAssignResolute.Value.ToShortDateString() + ") ");
                sb.Append("по делу № " + info.CaseNumber + " ");
                // This branch follows a full act citation mid-sentence, which is why both forms
                // are lowercased, unlike the capitalized forms in the same-date branch.
                if (info.IsActing)
                    sb.Append($"исполняющим обязанности {manageType.Genitive.ToLower()} утвержден ");
                else
                    sb.Append($"{manageType.Ablative.ToLower()} утвержден ");
            }
            return sb.ToString();
        }

        /// <summary>
        /// Получить значение или заполнитель если значение отсутствует.
        /// </summary>
        /// <param name="value">Значение.</param>
        /// <returns></returns>
        private string ValueOrSpace(string value)
        {
            // Null and empty both become ten underscores; a whitespace-only value is not caught
            // and is printed as is.
            if (String.IsNullOrEmpty(value)) return SPACE_10;
            return value;
        }

        /// <summary>
        /// Получить значение или заполнитель если значение отсутствует.
        /// </summary>
        /// <param name="value">Значение.</param>
        /// <returns></returns>
        private string ValueOrSpace(DateTime value)
        {
            // The default DateTime (midnight, 1 January of year 1) is treated as missing; any
            // other value is printed with the current culture's short-date pattern.
            if (value == new DateTime()) return SPACE_DATE;
            return value.ToShortDateString();
        }

        /// <summary>
        /// Получить значение или заполнитель если значение отсутствует.
        /// </summary>
        /// <param name="value">Значение.</param>
        /// <returns></returns>
        private string ValueOrSpace(DateTime? value)
        {
            // Only a missing value gets the placeholder; a present default DateTime is still
            // formatted as a date.
            if (!value.HasValue || !value.HasValue) return SPACE_DATE;
            return value.Value.ToShortDateString();
        }

        /// <summary>
        /// Получить значение или заполнитель если значение отсутствует.
        /// </summary>
        /// <param name="value">Значение.</param>
        /// <returns></returns>
        private string ValueOrSpace(TimeSpan value)
        {
            // A zero span gives the placeholder; any other span prints its hours and minutes, e.g.
            // 9 h 5 min gives "09:05".
            if (value == new TimeSpan()) return SPACE_TIME;
            return string.Format("{0:hh\\:mm}", value);
        }

        #endregion
    }
}
