/*
 * Builds a text document for one debtor by joining fragments from StringTable with values from the
 * debtor and payment rows. BuildDocument appends, in fixed order, the debtor header, the column
 * header row, then either one row per DebtorsRow or a single placeholder row, then the table
 * footer and a closing block. Each helper fills its own StringBuilder and returns a string, so the
 * helpers share no state. Payment rows show a remainder worked out as balance minus fee, interest
 * and principal, the Description as a number where it parses, and the Description as a percentage
 * of that remainder. Absent values are replaced by fixed placeholder fragments.
 */
using System.Drawing;

namespace App.Data5 {
	public class ReportBuilder {

		#region константы

		private const string NotAvailable = "Н/Д";
		public static Color GrayColor = Color.FromArgb(172, 172, 172);

		/// <summary>
		/// These captions are filled once, when the type is initialized. They are public mutable
		/// static fields, so an assignment anywhere changes them for every later document.
		/// </summary>
		public static string TotalCaption = global::App.Resources.StringTable.cCY();
		public static string IncludingCaption = global::App.Resources.StringTable.cCy();
		public static string UnitCaption = global::App.Resources.StringTable.cCZ();

		#endregion константы

		/// <summary>
		/// Fragments are appended strictly in order, and the result is only the concatenation, so
		/// moving a call moves that block within the document. Payment rows follow the enumeration
		/// order of dataSet.Debtors.
		/// </summary>
		public static string BuildDocument(global::DataSync.DebtorTable.DebtorRow debtor, global::CreditorRegistry.DebtorsDataSet dataSet) {

			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(BuildDebtorHeader(debtor));
			builder.Append(BuildHeaderRow());

			// When dataSet.Debtors.ac is 0, the placeholder row stands in for the rows, so the
			// table never has a header with no body.
			if(dataSet.Debtors.ac == 0) {
				builder.Append(BuildEmptyRow());
			} else {
				foreach(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row in dataSet.Debtors) {
					builder.Append(BuildPaymentRow(row));
				}
			}

			builder.Append(BuildTableFooter());
			builder.Append(BuildClosingBlock());
			return builder.ToString();
		}

		/// <summary>
		/// Uses fixed fragments only and reads no row data.
		/// </summary>
		private static string BuildEmptyRow() {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCC());
			builder.Append(global::App.Resources.StringTable.cCc());
			builder.Append(global::App.Resources.StringTable.brX());
			builder.Append(global::App.Resources.StringTable.brX());
			builder.Append(global::App.Resources.StringTable.brX());
			builder.Append(global::App.Resources.StringTable.BoY());
			return builder.ToString();
		}

		private static string BuildTableFooter() {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCD());
			builder.Append(global::App.Resources.StringTable.BoZ());
			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildClosingBlock() {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCE());
			builder.Append(global::App.Resources.StringTable.cCe());
			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildHeaderRow() {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCF());
			builder.Append(global::App.Resources.StringTable.cCf());
			builder.Append(global::App.Resources.StringTable.cCG());
			builder.Append(global::App.Resources.StringTable.BoU());
			builder.Append(global::App.Resources.StringTable.cCg());
			builder.Append(global::App.Resources.StringTable.cCH());
			builder.Append(global::App.Resources.StringTable.cCh());
			builder.Append(global::App.Resources.StringTable.cCI());
			builder.Append(global::App.Resources.StringTable.cCi());
			builder.Append(global::App.Resources.StringTable.BoY());
			builder.Append(global::App.Resources.StringTable.BoU());
			builder.Append(global::App.Resources.StringTable.cCJ());
			builder.Append(global::App.Resources.StringTable.cCj());
			builder.Append(global::App.Resources.StringTable.cCK());
			builder.Append(global::App.Resources.StringTable.BoY());
			builder.Append(global::App.Resources.StringTable.cCk());
			builder.Append(global::App.Resources.StringTable.cCL());
			return builder.ToString();
		}

		/// <summary>
		/// Five cell groups, each opened by a fragment and closed by BoV, make up the row, which
		/// BoU opens and BoY closes. The order of the groups here fixes the order of the columns in
		/// each row.
		/// </summary>
		private static string BuildPaymentRow(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.BoU());
			builder.Append(global::App.Resources.StringTable.BPC());
			builder.Append(BuildCodeAndDateCells(row));
			builder.Append(global::App.Resources.StringTable.BoV());
			builder.Append(global::App.Resources.StringTable.BPC());
			builder.Append(BuildRemainderCell(row));
			builder.Append(global::App.Resources.StringTable.BoV());
			builder.Append(global::App.Resources.StringTable.BPC());
			builder.Append(BuildDescriptionCell(row));
			builder.Append(global::App.Resources.StringTable.BoV());
			// The percent cell opens with cCl instead of the BPC used by the other groups.
			builder.Append(global::App.Resources.StringTable.cCl());
			builder.Append(BuildPercentCell(row));
			builder.Append(global::App.Resources.StringTable.BoV());
			builder.Append(global::App.Resources.StringTable.BPC());
			builder.Append(BuildZipAndNameCells(row));
			builder.Append(global::App.Resources.StringTable.BoV());
			builder.Append(global::App.Resources.StringTable.BoY());
			return builder.ToString();
		}

		private static string BuildCodeAndDateCells(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			// The code is inserted through the cCM format string. Notes that are null or empty
			// both fall back to cCN.
			builder.AppendFormat(global::App.Resources.StringTable.cCM(), row.Code);
			builder.Append(global::App.Resources.StringTable.cCm());
			if(row.IsNotesNull() || string.IsNullOrEmpty(row.Notes)) {
				builder.Append(global::App.Resources.StringTable.cCN());
			} else {
				builder.Append(string.Format(global::App.Resources.StringTable.BCf(), row.Notes));
			}
			builder.Append(global::App.Resources.StringTable.cCd());
			builder.Append(global::App.Resources.StringTable.cCn());
			// A present date is printed with ToShortDateString, so its layout follows the current
			// culture.
			if(row.IsCreatedDateNull()) {
				builder.Append(global::App.Resources.StringTable.cCO());
			} else {
				builder.Append(row.CreatedDate.ToShortDateString());
			}

			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildRemainderCell(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCn());
			// Only a null Balance selects the placeholder. When Balance is present, null fee,
			// interest or principal count as 0. For example, Balance 1000, Fee 50, null Interest
			// and Principal 200 print 750.
			if(row.IsBalanceNull()) {
				builder.Append(global::App.Resources.StringTable.cCo());
			} else {
				builder.AppendFormat(global::App.Resources.StringTable.CachedString784(), global::AmaCore.TextUtils.FormatDouble(CalculateRemainder(row)));
			}

			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildDescriptionCell(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCn());
			if(row.IsDescriptionNull() || string.IsNullOrEmpty(row.Description)) {
				builder.Append(global::App.Resources.StringTable.cCP());
			} else {
				// Dots become commas before parsing, and double.TryParse uses the current culture,
				// so how "12.5" is read depends on whether that culture treats a comma as a
				// decimal or a group separator. When parsing fails, the comma-substituted text is
				// shown, not the original.
				string text = row.Description.Replace('.', ',');
				double value;
				if(double.TryParse(text, out value)) {
					builder.AppendFormat(global::App.Resources.StringTable.CachedString784(), global::AmaCore.TextUtils.FormatDouble(value));
				} else {
					builder.AppendFormat(global::App.Resources.StringTable.CachedString784(), text);
				}

			}

			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildPercentCell(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			// The placeholder is the starting value. A missing Description or any parse or format
			// failure, which the empty catch swallows, leaves it in place.
			string percent = global::App.Resources.StringTable.cCP();
			builder.Append(global::App.Resources.StringTable.cCn());
			if(!row.IsDescriptionNull() && !string.IsNullOrEmpty(row.Description)) {
				try {
					// Unlike the description cell, this parse uses the invariant culture after two
					// replacements taken from StringTable, so the same Description can parse here
					// and not there, or the reverse.
					double value = double.Parse(row.Description.Replace(global::App.Resources.StringTable.d(), global::App.Resources.StringTable.ao()).Replace(global::App.Resources.StringTable.Pf(), global::App.Resources.StringTable.BJ()), System.Globalization.CultureInfo.InvariantCulture);
					// The remainder is the total and the Description is the part. For example,
					// Description 63 against a remainder of 630 gives 10, formatted with the sq
					// pattern.
					percent = FormatPercent(CalculateRemainder(row), value);
				} catch(System.Exception) { }
			}
			// Guards against an empty result from the steps above by writing the placeholder
			// again.
			if(!string.IsNullOrEmpty(percent)) {
				builder.Append(percent);
			} else {
				builder.Append(global::App.Resources.StringTable.cCP());
			}
			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		private static string BuildZipAndNameCells(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCp());
			// A null and an empty Zip are handled alike. IsPaused then chooses between two
			// placeholders. A present Zip has every cCR occurrence replaced with cCr.
			if(row.IsZipNull() || string.IsNullOrEmpty(row.Zip)) {
				if(row.IsPaused) {
					builder.Append(global::App.Resources.StringTable.cCQ());
				} else {
					builder.Append(global::App.Resources.StringTable.cCq());
				}
			} else {
				builder.Append(row.Zip.Replace(global::App.Resources.StringTable.cCR(), global::App.Resources.StringTable.cCr()));
			}
			builder.Append(global::App.Resources.StringTable.cCd());
			builder.Append(global::App.Resources.StringTable.cCS());
			// Only a null Name selects the placeholder. An empty Name still goes through the ca
			// format.
			if(row.IsNameNull()) {
				builder.Append(global::App.Resources.StringTable.cCs());
			} else {
				builder.AppendFormat(global::App.Resources.StringTable.ca(), row.Name);
			}
			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		/// <summary>
		/// Writes the debtor block that opens the document, stamped with today's short date in the
		/// current culture.
		/// </summary>
		private static string BuildDebtorHeader(global::DataSync.DebtorTable.DebtorRow debtor) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(global::App.Resources.StringTable.cCT());
			builder.Append(global::App.Resources.StringTable.cCt());
			builder.Append(global::App.Resources.StringTable.cCU());
			// Name B is read only when ap() is false. For individual debtors it is then replaced
			// by the full name declined into the ablative case, which is built from the debtor
			// row.
			string debtorName = debtor.ap() ? string.Empty : debtor.B;
			bool isIndividual = global::DataAccess.DebtorRepository.IsIndividualDebtor(debtor);
			if(isIndividual) {
				debtorName = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null), global::OBVEVO.Domain.Declension.Padezh.Ablative);
			}
			builder.AppendFormat(global::App.Resources.StringTable.cCu(), debtorName, System.DateTime.Now.ToShortDateString());
			builder.Append(global::App.Resources.StringTable.cCV());
			builder.Append(global::App.Resources.StringTable.cCd());
			builder.Append(global::App.Resources.StringTable.cCv());
			// When Bs() is true, the four parts h, I, i and J, each blank when its flag says so,
			// are joined with separators. If all four are blank, placeholder cCW is shown through
			// ca. Otherwise p is written as is.
			if(debtor.Bs()) {
				string firstPart = debtor.Bc() ? string.Empty : debtor.h;
				string secondPart = debtor.Bd() ? string.Empty : debtor.I;
				string thirdPart = debtor.Be() ? string.Empty : debtor.i;
				string fourthPart = debtor.Bf() ? string.Empty : debtor.J;
				string joined = global::AmaCore.TextUtils.JoinWithSeparators(firstPart, secondPart, thirdPart, fourthPart);
				if(string.IsNullOrEmpty(joined)) {
					builder.AppendFormat(global::App.Resources.StringTable.ca(), global::App.Resources.StringTable.cCW());
				} else {
					builder.AppendFormat(global::App.Resources.StringTable.cCw(), joined);
				}
			} else {
				builder.AppendFormat(global::App.Resources.StringTable.ca(), debtor.p);
			}

			builder.Append(global::App.Resources.StringTable.cCd());
			builder.Append(global::App.Resources.StringTable.cCX());
			// When au() is true, individuals get nothing in this block and others get placeholder
			// cCW. When au() is false, d is written for both.
			if(debtor.au()) {
				if(!isIndividual) {
					builder.AppendFormat(global::App.Resources.StringTable.cCx(), global::App.Resources.StringTable.cCW());
				}
			} else {
				builder.AppendFormat(global::App.Resources.StringTable.cCx(), debtor.d);
			}
			builder.Append(global::App.Resources.StringTable.cCd());
			builder.Append(global::App.Resources.StringTable.cCd());
			return builder.ToString();
		}

		/// <summary>
		/// Null components count as 0, and any exception yields 0. For example, Balance 500, Fee
		/// 20, Interest 30 and null Principal give 450. A result of 0 makes the percent cell show
		/// its placeholder.
		/// </summary>
		private static double CalculateRemainder(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row) {
			try {
				double balance = row.IsBalanceNull() ? 0 : row.Balance;
				double fee = row.IsFeeNull() ? 0 : row.Fee;
				double interest = row.IsInterestNull() ? 0 : row.Interest;
				double principal = row.IsPrincipalNull() ? 0 : row.Principal;

				return balance - fee - interest - principal;
			} catch(System.Exception) { }
			return 0;
		}

		/// <summary>
		/// Gives part as a percentage of total, e.g. part 63 of total 630 gives 10. A part of 0 or
		/// less, or a total of 0, gives the placeholder. A double division by 0 gives infinity rather
		/// than throw, so the catch does not cover that case.
		/// </summary>
		private static string FormatPercent(double total, double part) {
			try {
				// Only the part must be positive. A negative total still divides, so part 50 with
				// total -200 gives -25.
				if(part > 0 && total != 0) {
					double percent = part / total * 100;
					return percent.ToString(global::App.Resources.StringTable.sq());
				} else {
					return global::App.Resources.StringTable.cCP();
				}
			} catch(System.Exception) {
				return global::App.Resources.StringTable.cCP();
			}
		}

		public ReportBuilder() {
		}
	}
}
