/*
 * Debtor subform with fields for the name in several grammatical cases, Inn and Ogrn, current and
 * total debt, and enforcement-case details. Every field attribute carries id 0. The constructor
 * assigns the 24 real owner numbers with SetOwner and merges a new DocumentKind between the debt
 * fields and the claim-date fields. GetFieldIds returns those 24 numbers through FieldIds; the
 * merged DocumentKind's own numbers are not in that list. The base ApplyValue converts each owner
 * number to a Guid to look up the field's flag row.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [Documents.Caption("Дебитор", "Дебитор")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Debtor2 : Addresses.BaseForm
    {
        [App.Reporting2.FormField(0L, "Имя", "________________")]
        [Documents.Caption("Имя")]
        protected App.Adapters.XmlFieldElement Name8;

        /// <summary>
        /// The five name fields hold the nominative, genitive, instrumental, accusative and dative
        /// forms, with owners 87, 719, 707, 737 and 720.
        /// </summary>
        [App.Reporting2.FormField(0L, "Имя_род", "________________")]
        [Documents.Caption("Имя (р. п.)")]
        protected App.Adapters.XmlFieldElement NameGenitive;

        [App.Reporting2.FormField(0L, "Имя_твор", "________________")]
        [Documents.Caption("Имя (тв. п.)")]
        protected App.Adapters.XmlFieldElement NameInstrumental;

        [App.Reporting2.FormField(0L, "Имя_вин", "________________")]
        [Documents.Caption("Имя (в. п.)")]
        protected App.Adapters.XmlFieldElement NameAccusative;

        [App.Reporting2.FormField(0L, "Имя_дат", "________________")]
        [Documents.Caption("Имя (дат. п.)")]
        protected App.Adapters.XmlFieldElement NameDative;

        /// <summary>
        /// The Inn field gets owner 728; the Ogrn field below gets 729.
        /// </summary>
        [App.Reporting2.FormField(0L, "ИНН", "________________")]
        [Documents.Caption("ИНН")]
        protected App.Adapters.XmlFieldElement Inn;

        [App.Reporting2.FormField(0L, "ОГРН", "________________")]
        [Documents.Caption("ОГРН")]
        protected App.Adapters.XmlFieldElement Ogrn;

        [App.Reporting2.FormField(0L, "Адрес", "________________")]
        [Documents.Caption("Адрес")]
        protected App.Adapters.XmlFieldElement Address;

        /// <summary>
        /// Debt and CurrentDebt are the only fields here with an empty placeholder; their owners
        /// are 86 and 730.
        /// </summary>
        [App.Reporting2.FormField(0L, "Задолженность", "")]
        [Documents.Caption("Задолженность")]
        protected App.Adapters.XmlFieldElement Debt;

        [App.Reporting2.FormField(0L, "Задолженность_текущая", "")]
        [Documents.Caption("Задолженность текущая")]
        protected App.Adapters.XmlFieldElement CurrentDebt;

        protected DocumentKind document;

        /// <summary>
        /// The date fields share the underscored date placeholder. The claim date gets owner 721
        /// and the lawsuit date 732.
        /// </summary>
        [App.Reporting2.FormField(0L, "Дата_направления_претензии", "__.__.____ г.")]
        [Documents.Caption("Дата направления претензии")]
        protected App.Adapters.XmlFieldElement ClaimDate;

        [App.Reporting2.FormField(0L, "Дата_судебного_иска", "__.__.____ г.")]
        [Documents.Caption("Дата судебного иска")]
        protected App.Adapters.XmlFieldElement LawsuitDate;

        [App.Reporting2.FormField(0L, "Серия_номер_исполнительного_листа", "________________________")]
        [Documents.Caption("Серия и номер исполнительного листа")]
        protected App.Adapters.XmlFieldElement EnforcementSheetSeries;

        [App.Reporting2.FormField(0L, "Дата_исполнительного_листа", "__.__.____ г.")]
        [Documents.Caption("Дата исполнительного листа")]
        protected App.Adapters.XmlFieldElement EnforcementSheetDate;

        [App.Reporting2.FormField(0L, "Номер_дела_о_банкротств", "____________")]
        [Documents.Caption("Номер дела о банкротстве")]
        protected App.Adapters.XmlFieldElement BankruptcyCaseNumber;

        /// <summary>
        /// The case-number and court numbers run 724, 726, 727 and skip 725, which DocumentKind
        /// uses for its DocumentType.
        /// </summary>
        [App.Reporting2.FormField(0L, "Номер_дела_о_взыскании", "____________")]
        [Documents.Caption("Номер дела о взыскании")]
        protected App.Adapters.XmlFieldElement RecoveryCaseNumber;

        [App.Reporting2.FormField(0L, "Суд_дела_о_взыскании", "________________________")]
        [Documents.Caption("Суд дела о взыскании")]
        protected App.Adapters.XmlFieldElement RecoveryCourt;

        [App.Reporting2.FormField(0L, "Суд_дела_о_взыскании_твор", "________________________")]
        [Documents.Caption("Суд дела о взыскании (тв. п.)")]
        protected App.Adapters.XmlFieldElement RecoveryCourtInstrumental;

        [App.Reporting2.FormField(0L, "Суд_дела_о_взыскании_род", "________________________")]
        [Documents.Caption("Суд дела о взыскании (р. п.)")]
        protected App.Adapters.XmlFieldElement RecoveryCourtGenitive;

        /// <summary>
        /// The bailiff's name in three cases gets owners 776, 777 and 778; the proceeding number
        /// and date follow with 779 and 780.
        /// </summary>
        [App.Reporting2.FormField(0L, "ФИО_судебного_пристава-исполнителя", "________________________")]
        [Documents.Caption("ФИО судебного пристава-исполнителя")]
        protected App.Adapters.XmlFieldElement BailiffName;

        [App.Reporting2.FormField(0L, "ФИО_судебного_пристава-исполнителя_род", "________________________")]
        [Documents.Caption("ФИО судебного пристава-исполнителя (р. п.)")]
        protected App.Adapters.XmlFieldElement BailiffGenitive;

        [App.Reporting2.FormField(0L, "ФИО_судебного_пристава-исполнителя_дат", "________________________")]
        [Documents.Caption("ФИО судебного пристава-исполнителя (д. п.)")]
        protected App.Adapters.XmlFieldElement BailiffDative;

        [App.Reporting2.FormField(0L, "Номер_исполнительного_производства", "________________________")]
        [Documents.Caption("Номер исполнительного производства")]
        protected App.Adapters.XmlFieldElement EnforcementProceedingNumber;

        [App.Reporting2.FormField(0L, "Дата_исполнительного_производства", "__.__.____ г.")]
        [Documents.Caption("Дата исполнительного производства")]
        protected App.Adapters.XmlFieldElement EnforcementProceedingDate;

        /// <summary>
        /// Returns the shared static array, which lists only Debtor2's own 24 numbers.
        /// </summary>
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return Debtor2.FieldIds;
        }

        /// <summary>
        /// Owners are assigned in the same order that FieldIds lists them. The base constructor
        /// must already have created every field, or these calls throw.
        /// </summary>
        public Debtor2()
            : base(App.Resources.StringTable.DebtorName(), App.Appointments.ToggleState.On, App.Resources.StringTable.DebtorName())
        {
            this.document = null;
            this.Name8.SetOwner(87);
            this.NameGenitive.SetOwner(719);
            this.NameInstrumental.SetOwner(707);
            this.NameAccusative.SetOwner(737);
            this.NameDative.SetOwner(720);
            this.Inn.SetOwner(728);
            this.Ogrn.SetOwner(729);
            this.Address.SetOwner(85);
            this.Debt.SetOwner(86);
            this.CurrentDebt.SetOwner(730);
            // The new DocumentKind's constructor has already set its six owners (725, 731, 704,
            // 709, 705, 706) before the instance reaches Merge.
            Merge(new DocumentKind());
            this.ClaimDate.SetOwner(721);
            this.LawsuitDate.SetOwner(732);
            this.EnforcementSheetSeries.SetOwner(722);
            this.EnforcementSheetDate.SetOwner(723);
            this.BankruptcyCaseNumber.SetOwner(724);
            this.RecoveryCaseNumber.SetOwner(726);
            this.RecoveryCourt.SetOwner(727);
            this.RecoveryCourtInstrumental.SetOwner(733);
            this.RecoveryCourtGenitive.SetOwner(734);
            this.BailiffName.SetOwner(776);
            this.BailiffGenitive.SetOwner(777);
            this.BailiffDative.SetOwner(778);
            this.EnforcementProceedingNumber.SetOwner(779);
            this.EnforcementProceedingDate.SetOwner(780);
        }

        /// <summary>
        /// 24 entries: ten for the names, Inn, Ogrn, address and debts, then fourteen for the
        /// claim, court, bailiff and proceeding fields. They match the SetOwner calls one for one.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            87L, 719L, 707L, 737L, 720L, 728L, 729L, 85L, 86L, 730L, 721L, 732L, 722L, 723L, 724L, 726L, 727L, 733L, 734L,
            776L, 777L, 778L, 779L, 780L
        };
    }
}
