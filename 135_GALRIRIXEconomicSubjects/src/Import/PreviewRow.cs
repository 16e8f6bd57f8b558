using System;
using System.Collections;
using System.Data;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Import;
using S_Import = GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	internal class PreviewRow : PreviewRowBase
	{
		internal ILegalPerson lp;
		internal INaturalPerson np;
		public override IEconomicItem Item
		{
			get
			{
				// The type is fixed by the constructor, so the other object is parsed but never
				// returned.
				ISubject ret = null;
				// if type is represented as Legal Person, return lp
				// otherwise return np
				ret = (type == typeof(ILegalPerson)) ? (ISubject)lp : (ISubject)np;
				return ret;
			}
		}
		public override string Name
		{
			get { return SubjectUtil.NameForList((ISubject)Item); }
		}
		public override string Type
		{
			get { return (type == typeof(ILegalPerson)) ? "орг." : "физ.л."; }
		}

		/// <summary>
		/// Takes the parsers specified in 
		/// settings for the columns specified in column_value_map
		/// and parses the current row into the LP or NP's properties.
		/// Sets the type of the subject to type of natural if the
		/// content from column specified by itypecolumn checks out
		/// clean with the natural person's checker in settings
		/// 
		/// If itypecolumn is -1, an empty string is passed to the checker instead
		/// </summary>
		/// <param name="settings">Wizard's settings</param>
		/// <param name="orow">current row we're parsing</param>
		/// <param name="cvmap">column value map</param>
		/// <param name="itypecolumn">column number for the current row with the subject type.
		/// Set to -1 to ignore.</param>
		public PreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note)
		{
			original_row = orow;
			column_values_map = cvmap;

			np = new S_Import.NaturalPerson();
			lp = new S_Import.LegalPerson();
			status = Status.isUndefined;

			((INoteable)lp).Note = note;
			((INoteable)np).Note = note;

			// Every parser sees each mapped cell. LegalPerson-only parsers skip np and
			// NaturalPerson-only parsers skip lp, and all others fill both.
			foreach (int column in column_values_map)
			{
				ColumnFormatBase cf = (ColumnFormatBase)settings.columns[column];
				string cell = original_row[column].ToString();

				// This static list is reset for every column, so address parts do not carry over
				// between columns.
				ParsersForColumnForm.typeAddress = new ArrayList();
				foreach (ICellParser parser in cf.Parsers)
				{
					if (parser.Type != "LegalPerson")
						parser.ParseToItem(cell, np);
					if (parser.Type != "NaturalPerson")
						parser.ParseToItem(cell, lp);
				}
			}

			// check to see if it's a legal or natural person
			// check the type column if we were asked to
			string type_cell = (itypecolumn == -1) ? "" : original_row[itypecolumn].ToString().Trim();
			// The checker decides the type from the type cell and from the parsed natural person.
			bool isnatural = ((Settings)settings).natural_person_checker.IsRightNaturalPerson(type_cell, np);
			type = (isnatural) ? typeof(INaturalPerson) : typeof(ILegalPerson);
		}
	}
}
