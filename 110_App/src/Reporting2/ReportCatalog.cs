/*
 * Holds constant report identifiers, titles and file names for a singleton catalog. Building its
 * single Instance binds 23 StringTable keys to their types in TypeRegistry. ResolveDisplayName
 * builds a display string by a late-bound static call on string. GenerateAndOpenReport turns a
 * ClaimCard into a node and writes it to a file. It then trims and converts that file.
 * OfficeFormats only names format strings.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Reporting2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public sealed class ReportCatalog
	{
		/// <summary>
		/// Report identifiers all share the "common::" prefix.
		/// </summary>
		public const string GridReport = "common::grid_report";

		public const string GridReportWord = "common::grid_report_word";

		public const string HtmlReportDoc = "common::html_report_doc";

		public const string BalanceReport = "common::balance";

		public const string CurrentRegistry = "common::registry_current";

		public const string ExpenseInventory = "common::expense_inventory";

		public const string BuildingsRegistry = "common::registry_buildings";

		public const string RegistryTitle = "Реестр требований о передаче жилых помещений";

		public const string RegistryDocFileName = "Реестр требований о передаче жилых помещений.doc";

		/// <summary>
		/// The {0} in these two strings is a composite-format placeholder that callers must fill.
		/// </summary>
		public const string CreditorExtractTitle = "Выписка из реестра требований о передаче жилых помещений для кредитора {0}";

		public const string CreditorExtractDocFileName = "Выписка из реестра требований о передаче жилых помещений для кредитора {0}.doc";

		public const string RegistryClaimGrid = "common::registry_claim_grid";

		/// <summary>
		/// Reading Instance first runs the static initializer, and with it the private constructor.
		/// The bindings are therefore registered once per application domain.
		/// </summary>
		public static readonly ReportCatalog Instance = new ReportCatalog();

		/// <summary>
		/// The method has an empty body. Calling Instance.Refresh() is still enough to trigger the
		/// static initializer and its bindings.
		/// </summary>
		public void Refresh()
		{
		}

		/// <summary>
		/// Each Bind call maps one StringTable key to a concrete type. A type added here is
		/// registered only when the catalog is first touched.
		/// </summary>
		private ReportCatalog()
		{
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEo(), typeof(global::App.Calendar.Refresh.OutgoingDocument));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEP(), typeof(global::App.Rendering.Manager2));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEp(), typeof(global::App.Calendar.Refresh.Company));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEQ(), typeof(global::App.Rendering.CitizenForm));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEq(), typeof(global::App.Rendering.ProcedureForm));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CER(), typeof(global::App.Calendar.Refresh.Meeting2));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.me(), typeof(global::App.Items.TaxOffice));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEr(), typeof(global::App.Items.Court));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CES(), typeof(global::App.Calendar.Refresh.Bank2));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEs(), typeof(global::App.Items.PrintingBody));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CET(), typeof(global::App.Items.Organization));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEt(), typeof(global::App.Calendar.Refresh.Creditor2));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEU(), typeof(global::App.Items.FiscalBody));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEu(), typeof(global::App.Items.AuthorizedBody));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.BJo(), typeof(global::App.Items.SelfRegulatoryOrganization));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEV(), typeof(global::App.Calendar.Refresh.Debtor2));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEv(), typeof(global::App.Calendar.Refresh.CounterpartyRecord));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEW(), typeof(global::App.Calendar.Refresh.ExpenseDocument));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEw(), typeof(global::App.Calendar.Refresh.OutgoingMailDocument));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEX(), typeof(global::App.Rendering.RegistersForm));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.CEx(), typeof(global::App.Calendar.Refresh.PropertyDocument));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.Bsw(), typeof(global::App.Builders.ReportLayout));
			global::App.Elements.TypeRegistry.Instance.Bind(global::App.Resources.StringTable.bJd(), typeof(global::App.Forms.PairFieldBinding));
		}

		/// <summary>
		/// Calls, through late binding, the static string member named by StringTable.bKm() with
		/// two arguments. The first is "УрФОВД" when regional is true, otherwise "УВД". The second
		/// is the name after sanitizing and trimming with PathHelper2's characters. The result is
		/// converted to string.
		/// </summary>
		public static string ResolveDisplayName(string name, bool regional = true)
		{
			return Conversions.ToString(NewLateBinding.LateGet(null, typeof(string), global::App.Resources.StringTable.bKm(), new object[] { Conversions.ToString(Interaction.IIf(regional, "УрФОВД", "УВД")), RuntimeHelpers.GetObjectValue(global::AmaCore.CommonHelpers.SanitizeFileName(name).Trim(global::App.Storage.PathHelper2.TrimChars())) }, null, null, null));
		}

		/// <summary>
		/// Builds a node from the card and merges a registry header section into it. The file is
		/// written with ReportGenerator.Confirm, and the same file is then trimmed and converted.
		/// </summary>
		public void GenerateAndOpenReport(ClaimCard card, string path = null)
		{
			global::App.Elements.IComNode node = global::App.Elements.DocumentLoader.Instance.Make(global::App.Resources.StringTable.CEZ(), RuntimeHelpers.GetObjectValue(card));
			node.Merge(new global::App.Forms.RegistryHeaderSection());
			// Interaction.IIf evaluates both branches, so a random temp file name is generated
			// even when path is given. Only a null path makes the temp path the one used.
			string text = Conversions.ToString(Interaction.IIf(path == null, Path.Combine(global::AmaCore.AppConfig.Current().TempFolder(), Path.GetRandomFileName() + global::App.Resources.StringTable.CEz()), RuntimeHelpers.GetObjectValue(path)));
			global::App.Import.ReportGenerator generator = new global::App.Import.ReportGenerator(node, false, text, false);
			generator.Confirm();
			global::Reports.WordDocumentHelper.TrimShortDocument(text);
			global::Reports.WordDocumentHelper.ConvertDocument(text, false, false, false, false, false, global::App.Resources.StringTable.ao());
		}
	}

	/// <summary>
	/// Name strings for the supported output formats.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class OfficeFormats
	{
		public const string WordFormat = "word";

		public const string ExcelFormat = "excel";

		public const string SystemFormat = "system";

		public const string OpenXmlFormat = "openxml";
	}
}
