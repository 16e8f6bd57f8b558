/*
 * Builds one text fragment, with "<br>" line breaks, from a single ManagerProcedure row and two
 * representative names. The row is fixed at construction, and the names are supplied on each
 * BuildReport call. The output opens with three formatted lines for the basis of authority, the
 * document date and number, and the representative. It then appends one of two bank-details
 * blocks, chosen by two fields of the row. Every piece of wording comes from StringTable formats
 * and texts.
 */
using AmaCore;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic;
using OBVEVO.Domain.Declension;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
namespace Reports
{
	[ComVisible(true)]
	public class ReportBuilder
	{
		/// <summary>
		/// The row is held in an instance field, so each ReportBuilder keeps the row it was
		/// constructed with.
		/// </summary>
		private ManagerProcedureDataSet.ManagerProcedureRow contractorRow;
		private ManagerProcedureDataSet.ManagerProcedureRow ContractorRow
		{
			get
			{
				return this.contractorRow;
			}
			set
			{
				this.contractorRow = value;
			}
		}
		public ReportBuilder(ManagerProcedureDataSet.ManagerProcedureRow contractor)
		{
			this.ContractorRow = contractor;
		}
		/// <summary>
		/// representativeFIO is the plain name: it is declined here and also inserted as-is into
		/// BankDetailsFormat03. representativeFIO_RP is never declined and is inserted as given
		/// into the representative line and several bank-details formats.
		/// </summary>
		public string BuildReport(string representativeFIO, string representativeFIO_RP)
		{
			StringBuilder stringBuilder = new StringBuilder();
			// The genitive form of the name is computed once. It becomes the second argument of
			// the basis format.
			string m_This = TextUtils.DeclinePhrase(representativeFIO, Padezh.Genitive);
			// Any nonzero ShortValue1 selects the "на основании устава" phrase and zero selects
			// "по доверенности". The chosen object is unwrapped and passed as the first format
			// argument.
			stringBuilder.AppendFormat(StringTable.ContractorBasisFormat(), RuntimeHelpers.GetObjectValue(Interaction.IIf(this.ContractorRow.ShortValue1 != 0, "на основании устава", "по доверенности")), m_This);
			// DateValue1 is rendered in the long date mode, and DocumentNumber follows it as the
			// second argument.
			stringBuilder.AppendFormat(StringTable.ContractorDocumentFormat(), CommonHelpers.FormatDate(this.ContractorRow.DateValue1, CommonHelpers.DateMode.Long), this.ContractorRow.DocumentNumber);
			stringBuilder.AppendFormat(StringTable.ContractorRepresentativeFormat(), representativeFIO_RP);
			// The long block is chosen when Column21 is null or TextValue7 is null or empty.
			// Because || short-circuits, TextValue7 is not read when IsColumn21Null() is true.
			if (this.ContractorRow.IsColumn21Null() || string.IsNullOrEmpty(this.ContractorRow.TextValue7))
			{
				stringBuilder.Append(StringTable.BankDetailsHeader());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText01());
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat01(), representativeFIO_RP);
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText02());
				stringBuilder.Append(StringTable.BankDetailsText03());
				stringBuilder.Append(StringTable.BankDetailsText04());
				stringBuilder.Append(StringTable.BankDetailsText05());
				stringBuilder.Append(StringTable.BankDetailsText06());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText07());
				stringBuilder.Append(StringTable.BankDetailsText08());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText09());
				stringBuilder.Append(StringTable.BankDetailsText10());
				stringBuilder.Append(StringTable.BankDetailsText11());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText12());
				stringBuilder.Append("<br>");
				// BankDetailsFormat02 and Format03 appear here and again further down, so both
				// names are written into two separate passages of this block.
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat02(), representativeFIO_RP);
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat03(), representativeFIO);
				stringBuilder.Append(StringTable.BankDetailsText13());
				stringBuilder.Append(StringTable.BankDetailsText14());
				stringBuilder.Append(StringTable.BankDetailsText15());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText16());
				stringBuilder.Append(StringTable.BankDetailsText17());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText18());
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat04(), representativeFIO_RP);
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText19());
				stringBuilder.Append("<br>");
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat02(), representativeFIO_RP);
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat03(), representativeFIO);
				stringBuilder.Append(StringTable.BankDetailsText20());
				stringBuilder.Append(StringTable.BankDetailsText14());
				stringBuilder.Append(StringTable.BankDetailsText15());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText21());
				stringBuilder.AppendFormat(StringTable.BankDetailsFormat05(), representativeFIO_RP);
			}
			else
			{
				// Otherwise only three fixed texts and one break are appended, and no names are
				// inserted.
				stringBuilder.Append(StringTable.BankDetailsText22());
				stringBuilder.Append("<br>");
				stringBuilder.Append(StringTable.BankDetailsText23());
				stringBuilder.Append(StringTable.BankDetailsText24());
			}
			return stringBuilder.ToString();
		}
	}
}
