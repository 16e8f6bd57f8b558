/*
 * Drives the wizard step where each source column gets its list of cell parsers. A context menu
 * built per column toggles predefined parsers, and each toggle keeps address and name part parsers
 * consistent with their group parser. A second dialog edits the custom field parsers. On saving,
 * the step checks that the first, last and middle name columns agree on legal or natural person.
 * It then sets the natural-person checker and the static ParsersForColumnForm.IsNaturalPerson
 * flag, which Step_ParseRows.FixParsers reads later.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using Xceed.Grid;
using GALRIRIX.Economic.Import;
using System.Collections.Generic;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class Step_FormatForColumns : GALRIRIX.Economic.Import.Step_FormatForColumnsBase
	{
		public override PredefinedBase PredefinedIns => Predefined.Instance;

		protected override bool IsInitBottomPanel => true;

		/// <summary>
		/// Uses as, so it yields null when the base settings are not this namespace's Settings.
		/// </summary>
		protected Settings Settings => m_Settings as Settings;

		/// <summary>
		/// Sets result to false only when CreateWho reports an error. Otherwise it writes the
		/// person-type rules into the checker.
		/// </summary>
		public override void DataSave(ref bool result)
		{
			IWho who = CreateWho(m_Settings.columns);

			if (who.Error)
			{
				MessageBox.Show("Поля \"Фамилия\", \"Имя\", \"Отчество\" заполнены не корректно, " + "проверьте правильно ли выбрано их назначение.", "Некорректные данные", MessageBoxButtons.OK, MessageBoxIcon.Error);

				result = false;
			}
			else
			{
				result = true;

				NaturalPerson_Checker nat_checker = Settings.natural_person_checker;

				// For legal persons the type column is not consulted, all three name parts are
				// required, and the step's checkboxes are ignored.
				if (who.Type == "LegalPerson")
				{
					nat_checker.ParseTypePerson = false;
					nat_checker.MustHaveLastName = true;
					nat_checker.MustHaveFirstName = true;
					nat_checker.MustHaveMiddleName = true;

					ParsersForColumnForm.IsNaturalPerson = false;
				}
				else if (who.Type == "NaturalPerson")
				{
					// For natural persons the checker follows the step's checkboxes.
					nat_checker.ParseTypePerson = check_NP_ParseByTypeColumn.Checked;
					nat_checker.MustHaveLastName = check_NP_must_have_LastName.Checked;
					nat_checker.MustHaveFirstName = check_NP_must_have_FirstName.Checked;
					nat_checker.MustHaveMiddleName = check_NP_must_have_MiddleName.Checked;

					ParsersForColumnForm.IsNaturalPerson = true;
				}
			}
		}

		/// <summary>
		/// Collects a person type for each of the first, last and middle name columns: LegalPerson
		/// for a NamesLegalFormat parser, NaturalPerson for NamesNaturalFormat, or both if a column
		/// has both. Differing types give an error, and no types give NaturalPerson. Example: a
		/// first name column with NamesNaturalFormat and a last name column with NamesLegalFormat
		/// give [NaturalPerson, LegalPerson], which fails at the second entry.
		/// </summary>
		protected IWho CreateWho(ArrayList columns)
		{
			Who result = new Who();

			IEnumerable FN = GetEnumerableOfNameParsers(columns, "FirstName");
			IEnumerable LN = GetEnumerableOfNameParsers(columns, "LastName");
			IEnumerable MN = GetEnumerableOfNameParsers(columns, "MiddleName");

			List<string> types = new List<string>();

			// The cast to ICollection holds because GetEnumerableOfNameParsers returns an array or
			// null.
			if (FN != null && (((ICollection)FN).Count > 0))
			{
				if (ExistParser(FN, typeof(NamesLegalFormat)))
					types.Add("LegalPerson");
				if (ExistParser(FN, typeof(NamesNaturalFormat)))
					types.Add("NaturalPerson");
			}
			if (LN != null && (((ICollection)LN).Count > 0))
			{
				if (ExistParser(LN, typeof(NamesLegalFormat)))
					types.Add("LegalPerson");
				if (ExistParser(LN, typeof(NamesNaturalFormat)))
					types.Add("NaturalPerson");
			}
			if (MN != null && (((ICollection)MN).Count > 0))
			{
				if (ExistParser(MN, typeof(NamesLegalFormat)))
					types.Add("LegalPerson");
				if (ExistParser(MN, typeof(NamesNaturalFormat)))
					types.Add("NaturalPerson");
			}

			// Each column adds at most two entries. Four or more therefore means some column
			// carried both kinds, which is already a mix.
			if (types.Count > 3)
			{
				result.Error = true;
				return result;
			}

			string type = null;
			for (int i = 0; i < types.Count; i++)
			{

				if (types[i] != null)
				{
					if (type == null)
						type = types[i];
					else if (types[i] != type)
					{
						result.Error = true;
						return result;
					}
				}
				else
				{
					result.Error = true;
					return result;
				}
			}

			// No name column has a typed name parser, so the result defaults to natural person
			// without error.
			if (type == null)
			{
				result.Error = false;
				result.Type = "NaturalPerson";
				return result;
			}

			result.Type = type;

			return result;
		}

		/// <summary>
		/// Returns the parsers of the first column whose Name is recognised as the requested name
		/// part, as an array taken from its ArrayList. Returns null when no column matches.
		/// </summary>
		private IEnumerable GetEnumerableOfNameParsers(ArrayList columns, string type)
		{
			foreach (ColumnFormatBase cf in columns)
				if (((ParsersForColumnForm.IsLastName(cf.Name)) &&
							     ((type) == ("LastName"))) ||
					((ParsersForColumnForm.IsFirstName(cf.Name)) &&
							     ((type) == ("FirstName"))) ||
					((ParsersForColumnForm.IsMiddleName(cf.Name)) &&
							     ((type) == ("MiddleName"))))
					return cf.Parsers.ToArray();
			return null;
		}

		/// <summary>
		/// Compares the exact runtime type, so an instance of a subclass does not count.
		/// </summary>
		public bool ExistParser(IEnumerable cell, System.Type type)
		{
			foreach (object o in cell)
				if (o.GetType() == type)
					return true;
			return false;
		}

		/// <summary>
		/// Set in RunContextMenuForColumnNumber and read by CreateMenuItem. fl1 is true when the
		/// column has no Address-type parser; fl2 is true when it has a parser named Имя, Фамилия
		/// or Отчество.
		/// </summary>
		bool fl1 = false;
		bool fl2 = false;

		/// <summary>
		/// Changes from the dialog are written back, and the column refreshed, only when it returns
		/// OK.
		/// </summary>
		protected override void EditFormatsForColumnNumber(int icol)
		{
			ColumnFormat cf = (ColumnFormat)m_Settings.columns[icol];

			ParsersForColumnForm pfcf = new ParsersForColumnForm();
			pfcf.DataLoad(cf);

			if (pfcf.ShowDialog() == DialogResult.OK)
			{
				pfcf.DataSave(cf);
				UpdateColumnAfterChanging(icol);
			}
		}

		/// <summary>
		/// Selects column icol in both grids, then builds its parser menu grouped by kind. Each
		/// item is checked when the column already holds that parser. A disabled header with a bar
		/// break puts the smart parsers in a separate menu column.
		/// </summary>
		protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos)
		{

			ColumnFormatBase cf;
			cf = (ColumnFormatBase)m_Settings.columns[icol];

			gridFormatSelectRow(icol);
			gridPreviewSelectColumn(icol);

			ContextMenu cmenu;
			MenuItem mcat;
			MenuItem mitem;
			cmenu = new ContextMenu();
			mcat = new MenuItem("Обычные форматы:");
			// Disabled so the header line cannot be clicked as a parser.
			mcat.Enabled = false;
			cmenu.MenuItems.Add(mcat);
			foreach (ICellParser cp in Predefined.UsualParsers)
				cmenu.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));

			// Add address formats
			mcat = new MenuItem("Данные об адресе:");
			foreach (ICellParser cp in Predefined.AddressParsers)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));

			mitem = new MenuItem("-");
			mcat.MenuItems.Add(mitem);


			// Computed before the DataFor items and every later group are created, because
			// CreateMenuItem reads these flags to enable Address and Names items.
			fl1 = NotContainsType(cf.Parsers, "Address");
			fl2 = (!NotContainsName(cf.Parsers, "Имя") ||
				    !NotContainsName(cf.Parsers, "Фамилия") ||
				    !NotContainsName(cf.Parsers, "Отчество"));

			foreach (ICellParser cp in Predefined.DataFor)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));


			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("ФИО:");

			foreach (ICellParser cp in Predefined.NamesParsers)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));

			mitem = new MenuItem("-");
			mcat.MenuItems.Add(mitem);

			foreach (ICellParser cp in Predefined.NamesForParser)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("Паспортные данные:");
			foreach (ICellParser cp in Predefined.PassportDataParsers)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("Реквизиты организации:");
			foreach (ICellParser cp in Predefined.RussianTaxInfoParsers)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("Банковские реквизиты:");
			foreach (ICellParser cp in Predefined.BankAccountParser)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("Личные данные:");
			foreach (ICellParser cp in Predefined.PersonalDataParser)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			mcat = new MenuItem("Данные об организации:");
			foreach (ICellParser cp in Predefined.OrganizationInfoParser)
				mcat.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));
			cmenu.MenuItems.Add(mcat);

			// Adds one entry per custom field parser. Its label lists the column's current custom
			// field names, so fields A and B give "Пользовательские поля: A, B". Clicking it opens
			// ShowCustomFieldForm instead of toggling a parser.
			foreach (ICellParser cp in Predefined.CustomFieldsParser)
			{
				IList<ICellParser> customFields = GetCustomFields(cf.Parsers);
				string[] values = new string[customFields.Count];
				string label;
				for (int i = 0; i < customFields.Count; i++)
				{
					values[i] = customFields[i].Name;
				}

				label = String.Empty;
				if (customFields.Count > 0)
				{
					label = String.Format("Пользовательские поля: {0}", String.Join(", ", values));
				}
				else
				{
					label = "Ввести пользовательское поле";
				}

				MenuItem item = new MenuItem(label);
				item.Click += new EventHandler(ShowCustomFieldForm);
				cmenu.MenuItems.Add(item);
			}

			mcat = new MenuItem("Умные правила распознавания:");
			mcat.Enabled = false;
			mcat.BarBreak = true;

			cmenu.MenuItems.Add(mcat);
			foreach (ICellParser cp in Predefined.SmartParsers)
				cmenu.MenuItems.Add(CreateMenuItem(cp, cf.Parsers));

			// Shows the menu 30 pixels above the requested point.
			pos.Y -= 30;

			cmenu.Show(ctrl, pos);
		}

		/// <summary>
		/// Opens the custom field dialog for the column selected in gridFormat. The dialog is
		/// prefilled with the column's stored custom names or, if there are none, with its source
		/// column name. On OK, every non-custom parser is kept in its order, and one
		/// CustomFieldFormat per non-blank trimmed name is appended after them.
		/// </summary>
		protected override void ShowCustomFieldForm(object o, EventArgs e)
		{
			MenuItem item = o as MenuItem;

			if (o == null)
			{
				return;
			}

			int index = ((DataRow)gridFormat.CurrentRow).Index;
			ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[index];

			ArrayList cf_parsers = cf.Parsers;
			string columnName = String.Empty;

			int i = 0;
			// Takes the source column name at the same position as the grid row. It stays empty if
			// the source has fewer columns.
			foreach (string name in m_Source.GetColumnNames())
			{
				if (i++ == index)
				{
					columnName = name;
					break;
				}
			}

			SetCustomFieldForm scff = new SetCustomFieldForm();

			// Replaces each character that fails the custom field name pattern with a space, so
			// the suggested name keeps its length.
			if (!System.Text.RegularExpressions.Regex.IsMatch(columnName, UCCustomFields.CustomFieldNamePattern))
			{
				System.Text.StringBuilder sb = new System.Text.StringBuilder(columnName);
				for (int i1 = 0; i1 < sb.Length; i1++)
				{
					if (!System.Text.RegularExpressions.Regex.IsMatch(sb[i1].ToString(), UCCustomFields.CustomFieldNamePattern))
					{
						sb[i1] = ' ';
					}
				}
				columnName = sb.ToString();
			}
			scff.CustomFieldName = String.IsNullOrEmpty(cf.CustomFieldNames) ? columnName : cf.CustomFieldNames;
			if (scff.ShowDialog() == DialogResult.OK)
			{
				IList<ICellParser> result = new List<ICellParser>();
				foreach (ICellParser parser in cf_parsers)
				{
					if (!typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType()))
					{
						result.Add(parser);
					}
				}

				foreach (string value in scff.CustomFieldCollection)
				{
					string fieldName = value.Trim();
					if (!(String.IsNullOrEmpty(fieldName)))
					{
						result.Add(new CustomFieldFormat(fieldName));
					}
				}

				// Clears and refills the same ArrayList, so any holder of cf.Parsers sees the new
				// contents.
				cf_parsers.Clear();

				foreach (ICellParser p in result)
				{
					cf_parsers.Add(p);
				}

				UpdateColumnAfterChanging(index);
			}
		}

		/// <summary>
		/// Address-type items are enabled only while fl1 is false, and Names-type items only while
		/// fl2 is true.
		/// </summary>
		protected override MenuItem CreateMenuItem(ICellParser parser, ArrayList parsers)
		{
			MenuItem mitem = new MenuItem(parser.Name);
			mitem.Checked = parsers.Contains(parser);

			if (parser.Type == "Address")
				mitem.Enabled = !fl1;

			if (parser.Type == "Names")
				mitem.Enabled = fl2;


			mitem.Click += new EventHandler(mitem_Select);
			return mitem;
		}

		/// <summary>
		/// Toggles the parser whose name is the clicked item's text on the selected column.
		/// Removing a part can also drop its group parser, and removing the last group parser drops
		/// its parts. Adding an address or name part first adds the group parser "Юридический
		/// адрес" or "ФИО физического лица" when none is present.
		/// </summary>
		protected override void mitem_Select(object sender, EventArgs e)
		{
			MenuItem mitem = (MenuItem)sender;

			string ptype = mitem.Text;

			int index = ((DataRow)gridFormat.CurrentRow).Index;
			ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[index];
			ArrayList cf_parsers = cf.Parsers;

			ICellParser cp_item = PredefinedIns.TableParsers.FindParserByName(ptype);

			if (cf_parsers.Contains(cp_item))
			{
				cf_parsers.Remove(cp_item);

				if (ParsersForColumnForm.IsAddress(ptype))
				{
					// After the removal at most one parser remains, so the Address-type group
					// parser is dropped as well.
					if (cf.Parsers.Count < 2)
						DeleteType(cf_parsers, "Address");
				}
				else
				{
					// The removed parser was an Address-type group parser. If no Address-type
					// parser remains, the address part parsers go too.
					if (cp_item.Type == "Address")
						if (NotContainsType(cf_parsers, "Address"))
							DeleteParsers(cf_parsers, "Address");
				}

				if (ParsersForColumnForm.IsFirstName(ptype) ||
					    ParsersForColumnForm.IsLastName(ptype) ||
					    ParsersForColumnForm.IsMiddleName(ptype))
				{
					if (cf.Parsers.Count < 2)
						DeleteType(cf_parsers, "Names");
				}
				else
				{
					// Once neither full-name group parser remains, one first, one last and one
					// middle name parser are removed.
					if ((cp_item.Name == "ФИО руководителя") || (cp_item.Name == "ФИО физического лица"))
					{
						if (NotContainsName(cf_parsers, "ФИО руководителя") &&
							     NotContainsName(cf_parsers, "ФИО физического лица"))
						{
							DeleteParsers(cf_parsers, "FirstName");
							DeleteParsers(cf_parsers, "LastName");
							DeleteParsers(cf_parsers, "MiddleName");
						}
					}
				}

			}
			else
			{
				if (ParsersForColumnForm.IsAddress(ptype) && NotContainsType(cf_parsers, "Address"))
				{
					cf_parsers.Add(PredefinedIns.TableParsers.FindParserByName("Юридический адрес", Predefined.DataFor));
				}
				else if (
					    (ParsersForColumnForm.IsFirstName(ptype) || ParsersForColumnForm.IsLastName(ptype) ||
						    ParsersForColumnForm.IsMiddleName(ptype)) && NotContainsType(cf_parsers, "Names"))
					cf_parsers.Add(PredefinedIns.TableParsers.FindParserByName("ФИО физического лица", Predefined.NamesForParser));

				// Other parsers are appended. Address and name part parsers are moved to the
				// front, so they run first when PreviewRow applies a column's parsers in list
				// order.
				if (cp_item.Type != "Address" && cp_item.Type != "FirstName" &&
					    cp_item.Type != "MiddleName" && cp_item.Type != "LastName")
					cf_parsers.Add(cp_item);
				else
				{
					ArrayList buf = new ArrayList();
					CopyArrayList(cf_parsers, buf);
					cf_parsers.Clear();
					cf_parsers.Add(cp_item);
					CopyArrayList(buf, cf_parsers);
				}
			}

			UpdateColumnAfterChanging(index);
		}

		/// <summary>
		/// Gathers the parsers to drop into a separate list, because changing an ArrayList while
		/// enumerating it throws. For Address it takes every address part; for a name part it takes
		/// only the first match.
		/// </summary>
		void DeleteParsers(ArrayList arrlist, string type)
		{
			ArrayList new_arrlist = new ArrayList();

			foreach (ICellParser parser in arrlist)
			{
				if ((type) == ("Address"))
				{
					if (ParsersForColumnForm.IsAddress(parser.Name))
						new_arrlist.Add(parser);
				}
				else if (
					    (((type) == ("FirstName")) &&
					     (ParsersForColumnForm.IsFirstName(parser.Name))) ||
					    (((type) == ("MiddleName")) &&
					     (ParsersForColumnForm.IsMiddleName(parser.Name))) ||
					    (((type) == ("LastName")) &&
					     (ParsersForColumnForm.IsLastName(parser.Name))))
				{
					new_arrlist.Add(parser);
					break;
				}
			}

			DeleteParser(new_arrlist, arrlist);
		}
	}
}
