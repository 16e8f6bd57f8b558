/*
 * Declares three report forms whose fields carry a FormField attribute with a numeric id, a
 * template key and an underscore placeholder, plus a Caption attribute with the display text.
 * MarriageCertificate and DivorceCertificate each group four certificate fields and publish their
 * ids in a static FieldIds array. SpouseData declares the spouse's own fields. In its constructor
 * it merges new FullNameForm, PassportForm, MarriageCertificate and DivorceCertificate instances.
 * Its GetFieldIds override joins its own id list with the static id lists of those four sub-forms,
 * so the id arrays must stay in step with the attributes.
 */
using System.Collections.Generic;

namespace App.Rendering
{
	/// <summary>
	/// The Caption attribute carries the display title and a second, underscore-joined name.
	/// ComVisible(true) exposes the class to COM clients.
	/// </summary>
	[global::Documents.Caption("Свидетельство о заключении брака", "Свид_закл_брака")]
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public class MarriageCertificate : global::Addresses.BaseForm
	{
		/// <summary>
		/// The ids 809–812 on these four fields are exactly the values in FieldIds below.
		/// </summary>
		[global::App.Reporting2.FormField(809L, "Дата_закл_брака", "________________________")]
		[global::Documents.Caption("Дата заключения брака")]
		protected global::App.Adapters.XmlFieldElement MarriageDate;

		[global::App.Reporting2.FormField(810L, "Серия", "________________________")]
		[global::Documents.Caption("Серия свидетельства о заключении брака")]
		protected global::App.Adapters.XmlFieldElement Series;

		[global::App.Reporting2.FormField(811L, "Номер", "________________________")]
		[global::Documents.Caption("Номер свидетельства о заключении брака")]
		protected global::App.Adapters.XmlFieldElement Number;

		[global::App.Reporting2.FormField(812L, "Выдано", "________________________")]
		[global::Documents.Caption("Кем выдано свидетельство")]
		protected global::App.Adapters.XmlFieldElement IssuedBy;

		/// <summary>
		/// SpouseData.GetFieldIds reads this array, not the attributes. A field added here without
		/// its id in this array is left out of the spouse form's combined id list.
		/// </summary>
		protected internal static long[] FieldIds = new long[4] { 809L, 810L, 811L, 812L };

		/// <summary>
		/// The base constructor receives two StringTable values with ToggleState.Off between them;
		/// the class adds no setup of its own.
		/// </summary>
		public MarriageCertificate()
			: base(global::App.Resources.StringTable.EZo(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.bGE())
		{
		}
	}

	/// <summary>
	/// Mirrors MarriageCertificate field for field, using ids 814–817 in place of 809–812.
	/// </summary>
	[global::Documents.Caption("Свидетельство о расторжении брака","Свид_раст_брака")]
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DivorceCertificate : global::Addresses.BaseForm
	{
		[global::App.Reporting2.FormField(814L, "Дата_раст_брака", "________________________")]
		[global::Documents.Caption("Дата расторжения брака")]
		protected global::App.Adapters.XmlFieldElement DivorceDate;

		[global::App.Reporting2.FormField(815L, "Серия", "________________________")]
		[global::Documents.Caption("Серия свидетельства о расторжении брака")]
		protected global::App.Adapters.XmlFieldElement Series;

		[global::App.Reporting2.FormField(816L, "Номер", "________________________")]
		[global::Documents.Caption("Номер свидетельства о расторжении брака")]
		protected global::App.Adapters.XmlFieldElement Number;

		[global::App.Reporting2.FormField(817L, "Выдано", "________________________")]
		[global::Documents.Caption("Кем выдано свидетельство")]
		protected global::App.Adapters.XmlFieldElement IssuedBy;

		/// <summary>
		/// Kept equal to the four FormField ids above, for the same reason as
		/// MarriageCertificate.FieldIds.
		/// </summary>
		protected internal static long[] FieldIds = new long[4] { 814L, 815L, 816L, 817L };

		public DivorceCertificate()
			: base(global::App.Resources.StringTable.EZP(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.bGf())
		{
		}
	}

	/// <summary>
	/// BeginGroup=true is set on this form's caption and again on the full marriage certificate
	/// field below.
	/// </summary>
	[global::Documents.Caption("Данные о супруге", "Данные_о_супруге", BeginGroup=true)]
	[System.Runtime.InteropServices.ComVisible(true)]
	public class SpouseData : global::Addresses.BaseForm
	{
		[global::App.Reporting2.FormField(793L, "ФИО_полностью", "____________")]
		[global::Documents.Caption("ФИО (полностью)")]
		protected global::App.Adapters.XmlFieldElement FullName;

		/// <summary>
		/// This and the other sub-form typed fields have no FormField attribute, so they add no ids
		/// of their own. The sub-forms' fields are reached through Merge in the constructor.
		/// </summary>
		protected FullNameForm IdentityDocuments;

		[global::App.Reporting2.FormField(800L, "ИНН", "____________")]
		[global::Documents.Caption("ИНН супруга")]
		protected global::App.Adapters.XmlFieldElement Inn;

		[global::App.Reporting2.FormField(827L, "СНИЛС", "____________")]
		[global::Documents.Caption("СНИЛС супруга")]
		protected global::App.Adapters.XmlFieldElement Snils;

		[global::App.Reporting2.FormField(801L, "Адрес_регистрации_супруга", "____________")]
		[global::Documents.Caption("Адрес регистрации супруга")]
		protected global::App.Adapters.XmlFieldElement RegistrationAddress;

		[global::App.Reporting2.FormField(808L, "Паспортные_данные_полностью", "________")]
		[global::Documents.Caption("Паспортные данные (полностью)")]
		protected global::App.Adapters.XmlFieldElement PassportData;

		protected PassportForm RegistrationDocuments;

		[global::App.Reporting2.FormField(813L, "Свид_о_заключении_брака_полностью", "________________________")]
		[global::Documents.Caption("Свидетельство о заключении брака (полностью)", BeginGroup=true)]
		protected global::App.Adapters.XmlFieldElement MarriageCertificateFull;

		protected MarriageCertificate MarriageCertificateRecord;

		[global::App.Reporting2.FormField(818L, "Свид_о_расторжении_брака_полностью", "________________________")]
		[global::Documents.Caption("Свидетельство о расторжении брака (полностью)")]
		protected global::App.Adapters.XmlFieldElement DivorceCertificateFull;

		protected DivorceCertificate DivorceCertificateRecord;

		[global::App.Reporting2.FormField(824L, "Брачный_договор", "________________________")]
		[global::Documents.Caption("Брачный договор")]
		protected global::App.Adapters.XmlFieldElement MarriageContract;

		/// <summary>
		/// Holds 14 ids: those of the fields declared in this class, plus 794–799. The order
		/// follows the declarations, with 827 placed between 800 and 801.
		/// </summary>
		protected internal static long[] SpouseFieldIds = new long[14]
		{
			793L, 794L, 795L, 796L, 797L, 798L, 799L, 800L, 827L, 801L,
			808L, 813L, 818L, 824L
		};

		/// <summary>
		/// Builds the list in a fixed order: spouse ids, full name ids, passport ids, marriage ids,
		/// divorce ids. Nothing is deduplicated, so an id present in two arrays is returned twice.
		/// The size is 14 plus the FullNameForm and PassportForm counts plus 4 plus 4.
		/// </summary>
		public override long[] GetFieldIds()
		{
			List<long> list = new List<long>();
			list.AddRange(SpouseFieldIds);
			list.AddRange(FullNameForm.FieldIds);
			list.AddRange(PassportForm.PassportFieldIds);
			list.AddRange(MarriageCertificate.FieldIds);
			list.AddRange(DivorceCertificate.FieldIds);
			return list.ToArray();
		}

		/// <summary>
		/// The three sub-form record fields are set to null explicitly. The four sub-forms are then
		/// merged in the same order that GetFieldIds appends their id arrays.
		/// </summary>
		public SpouseData()
			: base(global::App.Resources.StringTable.EZp(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.EZQ())
		{
			RegistrationDocuments = null;
			MarriageCertificateRecord = null;
			DivorceCertificateRecord = null;
			Merge(new FullNameForm());
			Merge(new PassportForm());
			Merge(new MarriageCertificate());
			Merge(new DivorceCertificate());
		}
	}
}
