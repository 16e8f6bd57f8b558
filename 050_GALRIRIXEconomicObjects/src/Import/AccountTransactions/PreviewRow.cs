using System;
using System.Data;
using System.Collections;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Objects.Import.AccountTransactions;
using GALRIRIX.Economic.Objects.Smart;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	/// <summary>
	/// One parsed source row: picks the transaction type, creates the item and fills it from the
	/// mapped cells.
	/// </summary>
	class PreviewRow : PreviewRowBase {
		private Economic.Objects.IAccountTransaction item;

		public override IEconomicItem Item {
			get {
				return item;
			} // get
		}

		public override string Name {
			get {
				return item.Contact;
			} // get
		} // Name

		public override string Type {
			get {
				// Anything that is not Income, including Outcome, is shown as an expense.
				return (item is Income) ? "доход" : "расход";
			} // get
		} // Type

		public PreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note) {
			this.original_row = orow;
			this.column_values_map = cvmap;

			this.status = Status.New;
			// The type must be known before the item exists, so it is worked out first and
			// defaults to Income.
			this.type = getItemType(orow, settings.columns, cvmap, typeof(Income));

			// Creating item...
			item = Activator.CreateInstance(type) as Economic.Objects.IAccountTransaction;
			// The note is set before the parsers run, so a parser that writes Note overwrites it.
			item.Note = note;

			// Filling models
			foreach (int i in column_values_map) {
				ColumnFormatBase cf = (ColumnFormatBase)settings.columns[i];
				string cell_value = original_row[i].ToString();

				// Every parser of a column writes into the same item, so parser order decides
				// which value wins when two write the same field.
				foreach (ICellParser cp in cf.Parsers)
					cp.ParseToItem(cell_value, item);
			} // foreach
		} // PreviewRow

		// Do not use settings "n" column!
		private Type getItemType(DataRow original_row, ArrayList columns, int[] column_values_map, Type default_result) {
			// Later matches overwrite earlier ones: with an income column and then a valid outcome
			// column, the result is Outcome.
			Type result = default_result;

			// Using settings...
			foreach (int i in column_values_map) {
				ColumnFormatBase cf = columns[i] as ColumnFormatBase;
				string cell_value = original_row[i].ToString();

				foreach (ICellParser cp in cf.Parsers) {
					// First check is income
					AccountTransactions.IncomeFormat ift = cp as AccountTransactions.IncomeFormat;
					if (ift != null && ift.IsValid(cell_value))
						result = typeof(Income);

					// Second must be income but check is outcome parser now
					AccountTransactions.OutcomeFormat oft = cp as AccountTransactions.OutcomeFormat;
					if (oft != null && oft.IsValid(cell_value))
						result = typeof(Outcome);

					// But if type is income/outcome (two in one combined in checker)
					AccountTransactions.IncomeOutcomeFormat iot = cp as AccountTransactions.IncomeOutcomeFormat;
					// A combined income/outcome parser decides at once and ends the scan,
					// overriding any earlier match and ignoring later columns.
					if (iot != null) {
						if (iot.IsOutcome(cell_value))
							return typeof(Outcome);
						else
							return typeof(Income);
					} //	if
				} // foreach
			} // foreach

			return result;
		} // type
	} //	PreviewRow
} //	GALRIRIX.Economic.Objects.Import.AccountTransactions
