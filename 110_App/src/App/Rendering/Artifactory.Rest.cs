/*
 * Declares the form classes whose fields supply values to document templates in a bankruptcy case:
 * the citizen, the arbitration court, the acting manager, the publication, the insurance
 * agreement, the procedure and the registers. Each XmlFieldElement field carries a FormField
 * attribute with a numeric identifier, a key and blank-line text, plus a Caption. Fields typed as
 * object with a Separator caption only split the list into groups. CitizenForm and ProcedureForm
 * merge fresh sub-form instances in their constructors and join the sub-forms' static identifier
 * arrays in GetFieldIds. The ApplyValue overrides cast the incoming value to SubscriptionReport,
 * build derived texts or tables and store them with SetData. StringPair carries two strings that
 * PairFieldBinding turns into two XmlTextElement children.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Xml;
using Microsoft.VisualBasic.CompilerServices;
using Addresses;
using AddressSheets;
using App.Adapters;
using App.Appointments;
using App.Calendar.Refresh;
using App.Elements;
using App.Items;
using App.Reporting2;
using App.Resources;
using DataAccess;
using Documents;
using Reporting2;
using Reports;

namespace App.Rendering
{
    /// <summary>
    /// Person form. It holds seventeen own fields and merges nine sections covering addresses,
    /// identity document, accounts and spouse. GetFieldIds reports its own list plus only the
    /// identity-document and spouse lists.
    /// </summary>
    [Caption("Гражданин", "Гражданин")]
    [ComVisible(true)]
    public class CitizenForm : BaseForm
    {
        /// <summary>
        /// The first FormField argument is the identifier that fieldIds repeats. The second is the
        /// key, whose suffixes such as .Род or .Дат mark the grammatical case variants of the same
        /// name. The third is the blank-line text.
        /// </summary>
        [FormField(552L, "ФИО", "____________")]
        [Caption("ФИО (им. пад.)")]
        protected XmlFieldElement FullName;

        [FormField(553L, "ФИО.Род", "________________________")]
        [Caption("ФИО (род. пад.)")]
        protected XmlFieldElement FullNameGenitive;

        [FormField(561L, "ФИО.Дат", "________________________")]
        [Caption("ФИО (дат. пад.)")]
        protected XmlFieldElement FullNameDative;

        [FormField(889L, "ФИО.Вин", "________________________")]
        [Caption("ФИО (вин. пад.)")]
        protected XmlFieldElement FullNameAccusative;

        [FormField(554L, "ФИО.Твор", "________________________")]
        [Caption("ФИО (твор. пад.)")]
        protected XmlFieldElement FullNameInstrumental;

        [FormField(890L, "ФИО.Пред", "________________________")]
        [Caption("ФИО (пред.пад.)")]
        protected XmlFieldElement FullNamePrepositional;

        [FormField(580L, "ИО_Фамилия", "________________________")]
        [Caption("И.О. Фамилия")]
        protected XmlFieldElement InitialsSurname;

        [FormField(559L, "СНИЛС", "________________")]
        [Caption("СНИЛС")]
        protected XmlFieldElement Snils;

        [FormField(20L, "ИНН", "________________")]
        [Caption("ИНН")]
        protected XmlFieldElement Inn;

        [FormField(615L, "Адрес_рег_с_текстом", "регистрация по месту жительства: ________________________")]
        [Caption("Адрес регистрации с текстом")]
        protected XmlFieldElement RegistrationAddressText;

        [FormField(659L, "Лица_находящиеся_на_иждивении", "________________")]
        [Caption("Лица,находящиеся на иждивении")]
        protected XmlFieldElement DependentsList;

        [FormField(673L, "Формулировка_предыдущие_фио", "")]
        [Caption("Формулировка_предыдущие_фио")]
        protected XmlFieldElement PreviousNamesPhrase;

        [FormField(674L, "Формулировка_предыдущие_фио_только_фио", "")]
        [Caption("Формулировка предыдущие фио (только ФИО)")]
        protected XmlFieldElement PreviousNamesPhraseFioOnly;

        /// <summary>
        /// Not filled from the report's regular data. ApplyValue builds this text with
        /// ReportBuilder.
        /// </summary>
        [FormField(694L, "Признаки_фикт_банкротства", "")]
        [Caption("Выявление признаков фиктивного банкротства")]
        protected XmlFieldElement FictitiousBankruptcyIndicators;

        [FormField(698L, "Несостоятельным_ой", "")]
        [Caption("Несостоятельным(ой)")]
        protected XmlFieldElement InsolventWording;

        [FormField(750L, "Него_Неё", "________________")]
        [Caption("Него(Неё)")]
        protected XmlFieldElement SexPronounForm;

        [FormField(872L, "Дата_смерти", "________________")]
        [Caption("Дата смерти")]
        protected XmlFieldElement DateOfDeath;

        /// <summary>
        /// This field and the eight section fields below are set to null in the constructor. The
        /// instances passed to Merge are new objects and are not stored in these fields.
        /// </summary>
        protected RegistrationAddress RegistrationAddressSection;

        protected ActualAddress ActualAddressSection;

        protected IdentityDocument PersonSection;

        protected MainAccount MainAccountSection;

        protected AdditionalAccount AdditionalAccountSection;

        protected DepositAccount DepositAccountSection;

        protected PledgeAccount PledgeAccountSection;

        protected SeizedHousingAccount SeizedHousingAccountSection;

        protected SpouseData SpouseSection;

        /// <summary>
        /// Assigned once, in the constructor. GetFieldIds copies it into a new list, so the array
        /// it returns is not this field.
        /// </summary>
        private readonly long[] fieldIds;

        /// <summary>
        /// Precondition: value must be a SubscriptionReport. The indicator text is stored before
        /// the same value is passed on to the base implementation.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            // A direct cast: a value of another type throws InvalidCastException. A null value
            // passes the cast and then fails with NullReferenceException on the next call.
            SubscriptionReport report = (SubscriptionReport)value;
            string firstText = report.GetFirstText();
            string secondText = report.GetSecondText();
            // The builder is created from the report's source and combines the two texts read
            // above into one result.
            ReportBuilder builder = new ReportBuilder(report.GetSource());
            FictitiousBankruptcyIndicators.SetData(builder.BuildReport(firstText, secondText));
            // GetObjectValue returns a boxed copy when given a boxed value type and the same
            // reference otherwise, and that result is passed to the base.
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
        }

        /// <summary>
        /// Order of the result: the seventeen own identifiers, then IdentityDocument.FieldIds, then
        /// SpouseData.FieldIds. Duplicates are kept. If the two static lists held n and m items,
        /// the array would have 17 + n + m entries.
        /// </summary>
        [SpecialName]
        public override long[] GetFieldIds()
        {
            List<long> list = new List<long>();
            list.AddRange(fieldIds);
            list.AddRange(IdentityDocument.FieldIds);
            list.AddRange(SpouseData.FieldIds);
            return list.ToArray();
        }

        /// <summary>
        /// The base receives the form's name, ToggleState.Off and its caption, all taken from
        /// StringTable.
        /// </summary>
        public CitizenForm()
            : base(StringTable.CitizenFormName(), ToggleState.Off, StringTable.CitizenFormCaption())
        {
            RegistrationAddressSection = null;
            ActualAddressSection = null;
            PersonSection = null;
            MainAccountSection = null;
            AdditionalAccountSection = null;
            DepositAccountSection = null;
            PledgeAccountSection = null;
            SeizedHousingAccountSection = null;
            SpouseSection = null;
            // Holds the 17 identifiers of this form's own fields, one per FormField attribute
            // above. Update it whenever a field is added or removed.
            fieldIds = new long[17]
            {
                20L,
                552L,
                553L,
                554L,
                561L,
                889L,
                890L,
                559L,
                580L,
                615L,
                659L,
                673L,
                674L,
                694L,
                698L,
                750L,
                872L
            };
            // Nine Merge calls, one per section, each with a newly constructed instance.
            Merge(new RegistrationAddress());
            Merge(new ActualAddress());
            Merge(new IdentityDocument());
            Merge(new MainAccount());
            Merge(new AdditionalAccount());
            Merge(new DepositAccount());
            Merge(new PledgeAccount());
            Merge(new SeizedHousingAccount());
            Merge(new SpouseData());
        }
    }

    /// <summary>
    /// Court details: name in four grammatical cases, address and region. Its static CourtFieldIds
    /// is read by ProcedureForm.GetFieldIds, which merges this form.
    /// </summary>
    [Caption("Арбитражный суд", "АС")]
    [ComVisible(true)]
    public class ArbitrationCourtForm : BaseForm
    {
        [FormField(22L, "Наименование", "________________")]
        [Caption("Наименование")]
        protected XmlFieldElement CourtName;

        [FormField(292L, "Наименование.Род", "________________")]
        [Caption("Наименование (род. пад.)")]
        protected XmlFieldElement CourtNameGenitive;

        [FormField(325L, "Наименование.Твор", "________________")]
        [Caption("Наименование (твор. пад.)")]
        protected XmlFieldElement CourtNameInstrumental;

        [FormField(618L, "Наименование.Предл", "________________")]
        [Caption("Наименование (предл. пад.)")]
        protected XmlFieldElement CourtNamePrepositional;

        /// <summary>
        /// A separator entry: it has a Caption of kind Separator but no FormField, so it has no
        /// identifier and appears in no identifier list.
        /// </summary>
        [Caption("Sep", "Sep", ItemKind.Separator)]
        private object separator;

        [FormField(2L, "Адрес", "________________")]
        [Caption("Адрес")]
        protected XmlFieldElement CourtAddress;

        [FormField(441L, "Регион.Род", "________________")]
        [Caption("Регион (род. пад.)")]
        protected XmlFieldElement CourtRegionGenitive;

        /// <summary>
        /// Lists the six identifiers of the fields above, in a different order from the
        /// declarations. As a static array it is shared by every reader, and ProcedureForm copies
        /// it rather than holding it.
        /// </summary>
        protected internal static long[] CourtFieldIds = new long[6]
        {
            2L,
            22L,
            292L,
            325L,
            618L,
            441L
        };

        /// <summary>
        /// Only clears the separator. This form has no ApplyValue of its own, so filling is left to
        /// BaseForm.
        /// </summary>
        public ArbitrationCourtForm()
            : base(StringTable.CourtFormName(), ToggleState.Off, StringTable.CourtFormCaption())
        {
            separator = null;
        }
    }

    /// <summary>
    /// Position titles of the acting manager: full, abbreviated and lower-case forms, and case
    /// forms for genitive, dative and instrumental. The separators group these by case.
    /// </summary>
    [Caption("Исполняющий обязанности АУ", "ИО_АУ")]
    [ComVisible(true)]
    public class ActingManagerForm : BaseForm
    {
        [FormField(830L, "Должность_ИО_АУ", "____________")]
        [Caption("Должность ИО АУ")]
        protected XmlFieldElement ActingManagerPosition;

        [FormField(838L, "Должность_ИО_АУ.сокр", "____________")]
        [Caption("Должность ИО АУ (сокр.)")]
        protected XmlFieldElement ActingManagerPositionAbbrev;

        [FormField(834L, "Должность_ИО_АУ_с_мал_буквы", "____________")]
        [Caption("Должность ИО АУ (с мал. буквы)")]
        protected XmlFieldElement ActingManagerPositionLowercase;

        [FormField(842L, "Должность_ИО_АУ_сокр_с_мал_буквы", "____________")]
        [Caption("Должность ИО АУ (с мал. буквы, сокр.)")]
        protected XmlFieldElement ActingManagerPositionLowercaseAbbrev;

        [Caption("Sep01", "Sep01", ItemKind.Separator)]
        private object separator01;

        [FormField(831L, "Должность_ИО_АУ.Род", "____________")]
        [Caption("Должность ИО АУ (род. пад.)")]
        protected XmlFieldElement ActingManagerPositionGenitive;

        [FormField(835L, "Должность_ИО_АУ_с_мал_буквы.Род", "____________")]
        [Caption("Должность ИО АУ (с мал. буквы, род. пад.)")]
        protected XmlFieldElement ActingManagerPositionLowercaseGenitive;

        [Caption("Sep02", "Sep02", ItemKind.Separator)]
        private object separator02;

        [FormField(832L, "Должность_ИО_АУ.Дат", "____________")]
        [Caption("Должность ИО АУ (дат. пад.)")]
        protected XmlFieldElement ActingManagerPositionDative;

        [FormField(836L, "Должность_ИО_АУ_с_мал_буквы.Дат", "____________")]
        [Caption("Должность ИО АУ (с мал. буквы, дат. пад.)")]
        protected XmlFieldElement ActingManagerPositionLowercaseDative;

        [Caption("Sep03", "Sep03", ItemKind.Separator)]
        private object separator03;

        [FormField(833L, "Должность_ИО_АУ.Твор", "____________")]
        [Caption("Должность ИО АУ (твор. пад.)")]
        protected XmlFieldElement ActingManagerPositionInstrumental;

        [FormField(837L, "Должность_ИО_АУ_с_мал_буквы.Твор", "____________")]
        [Caption("Должность ИО АУ (с мал. буквы, твор. пад.)")]
        protected XmlFieldElement ActingManagerPositionLowercaseInstrumental;

        /// <summary>
        /// Ten identifiers, one for each field declared above: 830 to 838 in sequence and then 842.
        /// ProcedureForm.GetFieldIds appends them after the court identifiers.
        /// </summary>
        protected internal static long[] ActingManagerFieldIds = new long[10]
        {
            830L,
            831L,
            832L,
            833L,
            834L,
            835L,
            836L,
            837L,
            838L,
            842L
        };

        /// <summary>
        /// Clears the three separators. Like the court form, it relies on the base for filling.
        /// </summary>
        public ActingManagerForm()
            : base(StringTable.ActingManagerFormName(), ToggleState.Off, StringTable.ActingManagerFormCaption())
        {
            separator01 = null;
            separator02 = null;
            separator03 = null;
        }
    }

    /// <summary>
    /// Publication data: gazette issue and announcement, gazette details, and the federal register
    /// (ЕФРСБ) message. It also holds a deadline text computed thirty days after the publication
    /// date.
    /// </summary>
    [Caption("Публикация сведений о процедуре", "Публикация")]
    [ComVisible(true)]
    public class PublicationForm : BaseForm
    {
        /// <summary>
        /// ApplyValue reads this field's data after the base fill, to compute
        /// PublicationDeadlineText.
        /// </summary>
        [FormField(79L, "Дата", "«__» _____ 20__ г.")]
        [Caption("Дата публикации в газете")]
        protected XmlFieldElement PublicationDate;

        [FormField(294L, "Номер", "____")]
        [Caption("Номер газеты")]
        protected XmlFieldElement GazetteNumber;

        [FormField(511L, "Номер_объявления", "____")]
        [Caption("Номер объявления")]
        protected XmlFieldElement AnnouncementNumber;

        [FormField(41L, "Текст", "________________________")]
        [Caption("Текст объявления")]
        protected XmlFieldElement AnnouncementText;

        [Caption("Sep", "Sep", ItemKind.Separator)]
        private object separator;

        [FormField(24L, "Наименование", "____________")]
        [Caption("Наименование газеты")]
        protected XmlFieldElement GazetteName;

        [FormField(5L, "Адрес", "________________")]
        [Caption("Адрес газеты")]
        protected XmlFieldElement GazetteAddress;

        [FormField(265L, "Реквизиты", "________________________")]
        [Caption("Банковские реквизиты газеты")]
        protected XmlFieldElement GazetteBankDetails;

        [Caption("Sep1", "Sep1", ItemKind.Separator)]
        private object separator1;

        [FormField(542L, "Дата_публикации_на_ЕФРСБ", "________________________")]
        [Caption("Дата публикации на ЕФРСБ")]
        protected XmlFieldElement EfrsbPublicationDate;

        [FormField(545L, "Номер_сообщения_на_ЕФРСБ", "________________________")]
        [Caption("Номер сообщения на ЕФРСБ")]
        protected XmlFieldElement EfrsbMessageNumber;

        [FormField(624L, "Текст_сообщения", "________________________")]
        [Caption("Текст сообщения")]
        protected XmlFieldElement MessageText;

        /// <summary>
        /// ApplyValue sets this field's value after the base fill, either to the publication date
        /// plus thirty days or to StringTable.EmptyDeadlineText.
        /// </summary>
        [FormField(0L, "Тридцать_календарных_дней_от_даты_публикации", "«__» _____ 20__ г.")]
        [Caption("Тридцать календарных дней от даты публикации")]
        protected XmlFieldElement PublicationDeadlineText;

        /// <summary>
        /// Ten identifiers covering the publication, gazette and register message fields;
        /// PublicationDeadlineText is not among them. ProcedureForm.GetFieldIds appends this list.
        /// </summary>
        protected internal static long[] PublicationFieldIds = new long[10]
        {
            79L,
            5L,
            24L,
            41L,
            265L,
            294L,
            511L,
            542L,
            545L,
            624L
        };

        /// <summary>
        /// A three-item subset of PublicationFieldIds covering the gazette's name, address and bank
        /// details.
        /// </summary>
        internal static long[] GazetteFieldIds = new long[3]
        {
            24L,
            5L,
            265L
        };

        /// <summary>
        /// Order matters here: the base call runs first so that PublicationDate holds the incoming
        /// data before it is parsed.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
            // Conversions.ToString turns the stored data into text. DateTime.TryParse applies the
            // current culture, and any text it cannot parse leads to the else branch.
            if (DateTime.TryParse(Conversions.ToString(PublicationDate.GetData()), out var result))
            {
                // Adds thirty calendar days. For example, a date on the 5th of a 30-day month
                // gives the 5th of the next month. The result is then formatted with the current
                // culture's short date pattern, and StringTable.DateSuffix is appended.
                PublicationDeadlineText.SetData(result.AddDays(30.0).ToShortDateString() + StringTable.DateSuffix());
            }
            else
            {
                // When parsing fails, the deadline holds StringTable.EmptyDeadlineText instead of
                // a date.
                PublicationDeadlineText.SetData(StringTable.EmptyDeadlineText());
            }
        }

        /// <summary>
        /// Clears the two separators; all data work happens in ApplyValue.
        /// </summary>
        public PublicationForm()
            : base(StringTable.PublicationFormName(), ToggleState.Off, StringTable.PublicationFormCaption())
        {
            separator = null;
            separator1 = null;
        }
    }
}

namespace AddressSheets
{
    /// <summary>
    /// Insurance agreement form built on InsurerForm. It declares no fields of its own and only
    /// renumbers two inherited elements.
    /// </summary>
    [Caption("Дополнительный договор страхования", "Страховка")]
    [ComVisible(true)]
    public class InsuranceAgreementForm : InsurerForm
    {
        /// <summary>
        /// The two identifiers passed to SetOwner in the constructor. ProcedureForm.GetFieldIds
        /// appends them last.
        /// </summary>
        protected internal static long[] InsuranceFieldIds = new long[2]
        {
            284L,
            285L
        };

        /// <summary>
        /// The base gets this form's name, ToggleState.Off and caption from StringTable.
        /// </summary>
        public InsuranceAgreementForm()
            : base(StringTable.InsuranceFormName(), ToggleState.Off, StringTable.InsuranceFormCaption())
        {
            // Passes 284 and 285, the same numbers as InsuranceFieldIds, to the inherited
            // InsurerName and Requisites elements.
            InsurerName.SetOwner(284);
            Requisites.SetOwner(285);
        }
    }
}

namespace App.Rendering
{
    /// <summary>
    /// The main procedure form: court hearing data, manager position, case and ruling details,
    /// dates, references to the ruling, registry, claim sums and expenses. The constructor merges
    /// the court, acting manager, publication and insurance forms. ApplyValue builds two tables,
    /// and GetFieldIds joins five identifier lists.
    /// </summary>
    [Caption("Процедура", "Процедура")]
    [ComVisible(true)]
    public class ProcedureForm : BaseForm
    {
        [FormField(443L, "Наименование", "________________")]
        [Caption("Наименование")]
        protected XmlFieldElement ProcedureName;

        [Caption("Sep24", "Sep24", ItemKind.Separator)]
        private object separator24;

        /// <summary>
        /// Set to null in the constructor. The court data comes from a new ArbitrationCourtForm
        /// passed to Merge, not from this field.
        /// </summary>
        protected ArbitrationCourtForm CourtSection;

        [FormField(289L, "Дата_следующего_заседания", "«__» _____ 20__ г.")]
        [Caption("Дата и время следующего заседания в АС")]
        protected XmlFieldElement NextHearingDateTime;

        [FormField(852L, "Дата_адрес_следующего_заседания", "«__» _____ 20__ г.")]
        [Caption("Дата, время, адрес следующего заседания в АС")]
        protected XmlFieldElement NextHearingDateTimeAddress;

        [FormField(710L, "Десять_дней_до_даты_следующего_заседания", "«__» _____ 20__ г.")]
        [Caption("10 дней до даты следующего заседания в АС")]
        protected XmlFieldElement NextHearingTenDaysBefore;

        [FormField(690L, "Судья", "____________")]
        [Caption("Судья")]
        protected XmlFieldElement JudgeName;

        [Caption("Sep", "Sep", ItemKind.Separator)]
        private object separator;

        [FormField(317L, "Должность_АУ", "____________")]
        [Caption("Должность управляющего")]
        protected XmlFieldElement ManagerPosition;

        [FormField(318L, "Должность_АУ_с_мал_буквы", "____________")]
        [Caption("Должность управляющего (с мал. буквы)")]
        protected XmlFieldElement ManagerPositionLowercase;

        [FormField(319L, "Должность_АУ.Род", "____________")]
        [Caption("Должность управляющего (род. пад.)")]
        protected XmlFieldElement ManagerPositionGenitive;

        [FormField(579L, "Должность_АУ.Дат", "____________")]
        [Caption("Должность управляющего (дат. пад.)")]
        protected XmlFieldElement ManagerPositionDative;

        [FormField(327L, "Должность_АУ.Твор", "____________")]
        [Caption("Должность управляющего (твор. пад.)")]
        protected XmlFieldElement ManagerPositionInstrumental;

        /// <summary>
        /// Set to null in the constructor, like CourtSection. The merged ActingManagerForm instance
        /// is not stored here.
        /// </summary>
        protected ActingManagerForm ActingManagerSection;

        [Caption("Sep1", "Sep1", ItemKind.Separator)]
        private object separator1;

        [FormField(1L, "Номер_дела", "________________")]
        [Caption("Номер дела")]
        protected XmlFieldElement CaseNumber;

        [FormField(17L, "Дата_решения", "«__» _____ 20__ г.")]
        [Caption("Дата вынесения решения/определения")]
        protected XmlFieldElement RulingDate;

        [FormField(62L, "Реквизиты_решения", "________________________")]
        [Caption("Реквизиты решения/определения")]
        protected XmlFieldElement RulingDetails;

        [Caption("Sep12", "Sep12", ItemKind.Separator)]
        private object separator12;

        /// <summary>
        /// This field has its own identifier, separate from RulingDate.
        /// </summary>
        [FormField(73L, "Дата_введения", "«__» _____ 20__ г.")]
        [Caption("Дата введения")]
        protected XmlFieldElement IntroductionDate;

        [FormField(636L, "Дата_резолютивной_части_с_описанием", "«__» _____ 20__ г.")]
        [Caption("Дата (резол. части) введения с описанием")]
        protected XmlFieldElement IntroductionResolutiveDate;

        [FormField(144L, "Дата_окончания", "«__» _____ 20__ г.")]
        [Caption("Дата окончания")]
        protected XmlFieldElement EndDate;

        [FormField(613L, "Дата_окончания_продления", "«__» _____ 20__ г.")]
        [Caption("Дата окончания/продления")]
        protected XmlFieldElement ExtensionEndDate;

        [Caption("Sep2", "Sep2", ItemKind.Separator)]
        private object separator2;

        [FormField(33L, "Ссылка_на_решение_подр", "________________________")]
        [Caption("Ссылка на решение суда (подробно)")]
        protected XmlFieldElement RulingReferenceDetailed;

        [FormField(846L, "Ссылка_на_решение_подр2", "________________________")]
        [Caption("Ссылка на решение суда (подробно, ио ау)")]
        protected XmlFieldElement RulingReferenceDetailedActing;

        [FormField(519L, "Ссылка_на_решение_расш", "________________________")]
        [Caption("Ссылка на решение суда (расширенная, со СНИЛС)")]
        protected XmlFieldElement RulingReferenceExtendedSnils;

        [FormField(847L, "Ссылка_на_решение_расш2", "________________________")]
        [Caption("Ссылка на решение суда (расширенная, со СНИЛС, ио ау)")]
        protected XmlFieldElement RulingReferenceExtendedSnilsActing;

        [FormField(96L, "Ссылка_на_решение_крат", "________________")]
        [Caption("Ссылка на решение суда (кратко)")]
        protected XmlFieldElement RulingReferenceBrief;

        [FormField(628L, "Ссылка_на_решение_без_рекв", "________________")]
        [Caption("Ссылка на решение суда (без реквизитов)")]
        protected XmlFieldElement RulingReferenceWithoutDetails;

        [FormField(696L, "Ссылка_на_решение_время_заседания", "________________")]
        [Caption("Ссылка на решение суда (с временем заседания)")]
        protected XmlFieldElement RulingReferenceHearingTime;

        [Caption("Sep22", "Sep22", ItemKind.Separator)]
        private object separator22;

        [FormField(72L, "Дата_утверждения_АУ", "«__» _____ 20__ г.")]
        [Caption("Дата утверждения управляющего")]
        protected XmlFieldElement ManagerApprovalDate;

        [FormField(637L, "Дата_резолютивной_части_утверждения_АУ", "«__» _____ 20__ г.")]
        [Caption("Дата резолютивной части утверждения управляющего")]
        protected XmlFieldElement ManagerApprovalResolutiveDate;

        [FormField(34L, "Основание_действий_АУ", "________________________")]
        [Caption("Основание действий управляющего")]
        protected XmlFieldElement ManagerActionBasis;

        [FormField(619L, "Основание_действий_АУ_сокр", "________________________")]
        [Caption("Основание действий управляющего (сокр.)")]
        protected XmlFieldElement ManagerActionBasisAbbrev;

        [FormField(682L, "Основание_действий_АУ_тип_документа_род_падеж", "________________________")]
        [Caption("Тип документа основания действий АУ (род. падеж)")]
        protected XmlFieldElement ManagerActionBasisDocumentType;

        [FormField(871L, "Основание_утверждения_АУ_с_судом", "________________________")]
        [Caption("Основание утверждения АУ с судом")]
        protected XmlFieldElement ManagerApprovalCourtBasis;

        [Caption("Sep3", "Sep3", ItemKind.Separator)]
        private object separator3;

        /// <summary>
        /// Set to null in the constructor, like InsuranceSection below. The merged instances are
        /// not stored in either field.
        /// </summary>
        protected InsuranceAgreementForm InsuranceSection;

        protected PublicationForm PublicationLink;

        [FormField(610L, "Дата_закрытия_реестра", "__.__.____ г.")]
        [Caption("Дата закрытия реестра")]
        protected XmlFieldElement RegistryClosingDate;

        [FormField(647L, "Дата_закрытия_реестра_с_расш", "__.__.____ г.")]
        [Caption("Дата закрытия реестра с расшифровкой")]
        protected XmlFieldElement RegistryClosingDateDetailed;

        [FormField(616L, "Инфо_о_реестре_РИ", "________________________")]
        [Caption("Информация о реестре кредиторов (РИ)")]
        protected XmlFieldElement CreditorRegistryInfo;

        /// <summary>
        /// Filled in ApplyValue with the result of ReceiptBuilder.BuildReport.
        /// </summary>
        [FormField(667L, "Таблица_распоряжения_субсидиаркой", "________________________")]
        [Caption("Таблица распоряжения субсидиарной ответственностью")]
        protected XmlFieldElement SubsidiaryLiabilityTable;

        /// <summary>
        /// Filled in ApplyValue with the result of SecondaryReport.BuildDocument.
        /// </summary>
        [FormField(784L, "Таблица_инвентаризация_денежных_средств_КМ", "________________________")]
        [Caption("Таблица инвентаризация денежных средств (КМ)")]
        protected XmlFieldElement CashInventoryTable;

        [Caption("Sep23", "Sep23", ItemKind.Separator)]
        private object separator23;

        [FormField(442L, "Заявитель", "«__» _____ 20__ г.")]
        [Caption("Заявитель")]
        protected XmlFieldElement Applicant;

        [FormField(693L, "Дата_принятия_заявления", "__.__.____ г.")]
        [Caption("Дата принятия заявления")]
        protected XmlFieldElement ApplicationAcceptanceDate;

        [FormField(656L, "Два_года_до_принятия_заявления", "«__» _____ 20__ г.")]
        [Caption("Два года до даты принятия заявления")]
        protected XmlFieldElement TwoYearsBeforeApplication;

        [FormField(625L, "Три_года_до_принятия_заявления", "«__» _____ 20__ г.")]
        [Caption("Три года до даты принятия заявления")]
        protected XmlFieldElement ThreeYearsBeforeApplication;

        [FormField(681L, "Три_года_до_принятия_заявления_только_год", "«__» _____ 20__ г.")]
        [Caption("Три года до даты принятия заявления (только год)")]
        protected XmlFieldElement ThreeYearsBeforeApplicationYear;

        [Caption("Sep34", "Sep34", ItemKind.Separator)]
        private object separator34;

        [FormField(632L, "Сообщение_в_Коммерсант_о_торгах", "«__» _____ 20__ г.")]
        [Caption("Сообщение в Коммерсантъ о торгах")]
        protected XmlFieldElement KommersantMessageDate;

        [Caption("Sep33", "Sep33", ItemKind.Separator)]
        private object separator33;

        [FormField(649L, "Сумма_не_погашенных_текущих_требований", "«__» _____ 20__ г.")]
        [Caption("Сумма не погашенных текущих требований")]
        protected XmlFieldElement UnpaidCurrentClaims;

        [FormField(650L, "Сумма_не_погашенных_требований_кредиторов", "«__» _____ 20__ г.")]
        [Caption("Сумма не погашенных требований кредиторов")]
        protected XmlFieldElement UnpaidCreditorClaims;

        [FormField(651L, "Общая_сумма_не_погашенных_требований_кредиторов", "«__» _____ 20__ г.")]
        [Caption("Общая сумма не погашенных требований кредиторов")]
        protected XmlFieldElement TotalUnpaidCreditorClaims;

        [FormField(751L, "Ссылка_на_пункт_2_статьи_20.6", "")]
        [Caption("Ссылка на пункт 2 статьи 20.6")]
        protected XmlFieldElement ArticlePoint2Of20_6;

        [FormField(752L, "Ссылка_на_пункт_2_статьи_20.7", "")]
        [Caption("Ссылка на пункт 2 статьи 20.7")]
        protected XmlFieldElement ArticlePoint2Of20_7;

        [FormField(753L, "Список_непогашенных_расходов_АУ", "")]
        [Caption("Список непогашенных расходов АУ")]
        protected XmlFieldElement ManagerUnpaidExpensesList;

        [FormField(754L, "Доп_текст_о_возмещении_расходов_АУ", "")]
        [Caption("Доп. текст о возмещении расходов АУ")]
        protected XmlFieldElement ManagerExpenseCompensationText;

        [FormField(755L, "Фиксированное_вознаграждение_АУ", "____________")]
        [Caption("Фиксированное вознаграждение АУ")]
        protected XmlFieldElement ManagerFixedFee;

        [FormField(792L, "Причина_продления_срока_процедуры", "____________")]
        [Caption("Причина продления срока процедуры")]
        protected XmlFieldElement ProcedureExtensionReason;

        [FormField(860L, "Сумма_на_депозите", "____________")]
        [Caption("Сумма на депозите")]
        protected XmlFieldElement DepositAmount;

        [FormField(861L, "Финансирование_банкротства", "")]
        [Caption("Финансирование банкротства")]
        protected XmlFieldElement BankruptcyFinancing;

        [Caption("Sep4", "Sep4", ItemKind.Separator)]
        private object separator4;

        [FormField(873L, "Приложения_для_отчета_АУ", "")]
        [Caption("Приложение для отчета АУ")]
        protected XmlFieldElement ManagerReportAttachments;

        [FormField(874L, "Дата_отчета_АУ", "__.__.____ г.")]
        [Caption("Дата отчета АУ")]
        protected XmlFieldElement ManagerReportDate;

        /// <summary>
        /// Requested identifiers for this form. Some declared fields, such as 710, 852's neighbours
        /// 860 and 861, 873 and 874, are not listed, while 666 appears without a matching
        /// field here.
        /// </summary>
        protected static long[] ProcedureFieldIds = new long[40]
        {
            443L,
            289L,
            317L,
            318L,
            319L,
            327L,
            1L,
            73L,
            62L,
            17L,
            144L,
            636L,
            613L,
            33L,
            96L,
            628L,
            696L,
            72L,
            637L,
            34L,
            619L,
            682L,
            610L,
            616L,
            666L,
            442L,
            519L,
            579L,
            625L,
            681L,
            632L,
            656L,
            751L,
            752L,
            753L,
            754L,
            755L,
            784L,
            792L,
            852L
        };

        /// <summary>
        /// Precondition: value must be a SubscriptionReport, since a cast to any other type throws.
        /// Both tables are stored before the value is passed on to the base.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            SubscriptionReport report = (SubscriptionReport)value;
            // The builder takes the procedure identifier and the result of
            // DebtorRepository.HasDefaultDebtor, which is called with the report's debtor
            // identifier and a null second argument.
            ReceiptBuilder receiptBuilder = new ReceiptBuilder(report.ProcedureId, DebtorRepository.HasDefaultDebtor(report.DebtorId, null));
            SubsidiaryLiabilityTable.SetData(receiptBuilder.BuildReport());
            // A separate builder for the cash inventory table, keyed only by the procedure
            // identifier.
            SecondaryReport secondaryReport = new SecondaryReport(report.ProcedureId);
            CashInventoryTable.SetData(secondaryReport.BuildDocument());
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
        }

        [SpecialName]
        public override long[] GetFieldIds()
        {
            // Combines the procedure identifiers with those of the court, publication and
            // insurance sections that are merged in the constructor, plus the acting-manager
            // identifiers.
            ArrayList arrayList = new ArrayList();
            // ArrayList boxes each long as it is added. The order of lists matches the Merge order
            // in the constructor, with the procedure's own list first.
            arrayList.AddRange(ProcedureFieldIds);
            arrayList.AddRange(ArbitrationCourtForm.CourtFieldIds);
            arrayList.AddRange(ActingManagerForm.ActingManagerFieldIds);
            arrayList.AddRange(PublicationForm.PublicationFieldIds);
            arrayList.AddRange(InsuranceAgreementForm.InsuranceFieldIds);
            // ToArray(typeof(long)) unboxes every element back to long, which works because all
            // five sources are long arrays. Duplicates are kept, so the result has 40 + 6 + 10 +
            // 10 + 2 = 68 entries.
            return (long[])arrayList.ToArray(typeof(long));
        }

        /// <summary>
        /// ProcedureFormName is passed as both the name and the caption. The body clears every
        /// section and separator field and then merges the four sub-forms.
        /// </summary>
        public ProcedureForm()
            : base(StringTable.ProcedureFormName(), ToggleState.Off, StringTable.ProcedureFormName())
        {
            separator24 = null;
            CourtSection = null;
            separator = null;
            ActingManagerSection = null;
            separator1 = null;
            separator12 = null;
            separator2 = null;
            separator22 = null;
            separator3 = null;
            InsuranceSection = null;
            PublicationLink = null;
            separator23 = null;
            separator34 = null;
            separator33 = null;
            separator4 = null;
            // Merge order: court, acting manager, publication, insurance. GetFieldIds appends the
            // sub-form identifiers in this same order.
            Merge(new ArbitrationCourtForm());
            Merge(new ActingManagerForm());
            Merge(new PublicationForm());
            Merge(new InsuranceAgreementForm());
        }
    }

    /// <summary>
    /// Three register tables (outgoing, incoming and creditor claims), each produced by its own
    /// builder from the procedure identifier.
    /// </summary>
    [Caption("Реестры", "Реестры")]
    [ComVisible(true)]
    public class RegistersForm : BaseForm
    {
        [FormField(853L, "Реестр_исходящих", "________________________")]
        [Caption("Реестр исходящих")]
        protected XmlFieldElement OutgoingRegister;

        [FormField(854L, "Реестр_входящих", "________________________")]
        [Caption("Реестр входящих")]
        protected XmlFieldElement IncomingRegister;

        [FormField(855L, "Реестр_требований_кредиторов", "________________________")]
        [Caption("Реестр требований кредиторов")]
        protected XmlFieldElement CreditorClaimsRegister;

        /// <summary>
        /// Identifiers of the three register fields.
        /// </summary>
        protected internal static long[] RegisterFieldIds = new long[3]
        {
            853L,
            854L,
            855L
        };

        /// <summary>
        /// Precondition: value must be a SubscriptionReport. Unlike the other overrides, this one
        /// does not pass the value on to base.ApplyValue; each register field is set directly from
        /// its builder.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            SubscriptionReport report = (SubscriptionReport)value;
            // ArbitratorInsuranceSummary supplies the outgoing register; the next builder supplies
            // the incoming one.
            ArbitratorInsuranceSummary context = new ArbitratorInsuranceSummary(report.ProcedureId);
            OutgoingRegister.SetData(context.BuildReport());
            ArbitratorInsuranceReport insuranceReport = new ArbitratorInsuranceReport(report.ProcedureId);
            IncomingRegister.SetData(insuranceReport.BuildReport());
            // ReportBuilder2.Build supplies the creditor claims register, again keyed by the
            // procedure identifier.
            ReportBuilder2 registerBuilder = new ReportBuilder2(report.ProcedureId);
            CreditorClaimsRegister.SetData(registerBuilder.Build());
        }

        public RegistersForm()
            : base(StringTable.RegistersFormName(), ToggleState.Off, StringTable.RegistersFormName())
        {
        }
    }
}

namespace Reporting2
{
    /// <summary>
    /// A plain holder for two strings. PairFieldBinding.ApplyValue accepts a value of exactly this
    /// type and copies both strings into XML elements.
    /// </summary>
    [ComVisible(true)]
    public class StringPair
    {
        public string FirstValue;

        public string SecondValue;

        /// <summary>
        /// Stores both arguments unchanged: the first into FirstValue, the second into SecondValue.
        /// </summary>
        public StringPair(string xActivitiesComing_Text, string xActivitiesIncome_Text)
        {
            FirstValue = xActivitiesComing_Text;
            SecondValue = xActivitiesIncome_Text;
        }
    }
}

namespace App.Forms
{
    /// <summary>
    /// A ConfigElement whose ToXml writes its data as the inner markup of an element named after
    /// its lower-cased key.
    /// </summary>
    [ComVisible(true)]
    public class XmlTextElement : ConfigElement
    {
        public XmlTextElement()
        {
        }

        public XmlTextElement(string xNODEName, string in_value)
            : base(xNODEName, in_value)
        {
        }

        /// <summary>
        /// Passes the third argument through GetObjectValue, so a boxed value type reaches the base
        /// as a copy.
        /// </summary>
        public XmlTextElement(string xNODEName, string in_value, object Sectors)
            : base(xNODEName, in_value, RuntimeHelpers.GetObjectValue(Sectors))
        {
        }

        /// <summary>
        /// CreateElement only creates the element; the caller must insert the returned element into
        /// the document.
        /// </summary>
        public override XmlElement ToXml(XmlDocument xml_doc)
        {
            // ToLower uses the current culture. A key that is not a valid XML name makes
            // CreateElement throw XmlException.
            XmlElement obj = xml_doc.CreateElement(GetKey().ToLower());
            // InnerXml parses the text as markup. Data containing unbalanced tags or a bare
            // ampersand throws XmlException. Null data fails at ToString with
            // NullReferenceException.
            obj.InnerXml = GetData().ToString();
            return obj;
        }
    }

    /// <summary>
    /// A container that exposes a StringPair as two child text elements, FirstXmlField and
    /// SecondXmlField.
    /// </summary>
    [ComVisible(true)]
    public class PairFieldBinding : ContainerElement
    {
        public XmlTextElement FirstXmlField;

        public XmlTextElement SecondXmlField;

        /// <summary>
        /// Takes its name and caption from StringTable and starts with ToggleState.Off. Both
        /// element fields stay null until ApplyValue receives a StringPair.
        /// </summary>
        public PairFieldBinding()
            : base(StringTable.PairFormName(), ToggleState.Off, StringTable.PairFormCaption())
        {
        }

        /// <summary>
        /// Does not call the base implementation. A null value or any other type leaves the fields
        /// unchanged.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            // The check requires the exact type StringPair. An instance of a class derived from
            // StringPair fails it and is ignored.
            if (value != null && value.GetType() == typeof(StringPair))
            {
                // The element keys come from StringTable. Each accepted call creates two new
                // elements and replaces the references held in both fields.
                FirstXmlField = new XmlTextElement(StringTable.FirstValueKey(), ((StringPair)value).FirstValue);
                SecondXmlField = new XmlTextElement(StringTable.SecondValueKey(), ((StringPair)value).SecondValue);
                // Attaches both new elements in order, first then second; a repeated call attaches
                // its new pair again.
                Attach(FirstXmlField);
                Attach(SecondXmlField);
            }
        }
    }
}
