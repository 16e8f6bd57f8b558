/*
 * Wizard steps for importing legal and natural persons from a table. Step_FormatForColumns lets
 * the user attach parsers to each source column through a context menu, keeps companion address
 * and name parsers in step with the parts, and on save checks that the name columns agree on one
 * person type before configuring the natural-person checker and the static
 * ParsersForColumnForm.IsNaturalPerson flag. Step_ParseRows then builds a SubjectPreviewRow per
 * source row: it parses every mapped cell into a mock natural person and a mock legal person and
 * keeps whichever the checker accepts. Its FixParsers reads that static flag, so its questions
 * depend on DataSave having run. WizardForm picks the step assembly, standard or wrapping an
 * existing importer process.
 */
using System;
using System.Collections; // IList
using System.Collections.Generic;
using System.Linq;

using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.Text.RegularExpressions;

using Xceed.Grid;


using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;
using GALRIRIX.Economic.Subjects.Import;


namespace GALRIRIX.Economic.Subjects.Import
{
	public class Step_FormatForColumns : GALRIRIX.Economic.Import.Step_FormatForColumnsBase
	{
		#region override methods

		/// <summary>
		/// Holds base.NotContainsType(parsers, "Address") for the column whose menu is being built;
		/// CreateMenuItem enables Address-type items only while it is false.
		/// </summary>
		private bool _containtsAddressType;
		/// <summary>
		/// True unless all three NotContainsName checks for Имя, Фамилия and Отчество hold for the
		/// column; CreateMenuItem enables Names-type items only while it is true.
		/// </summary>
		private bool _containsNamesType;

		/// <summary>
		/// Parser catalogue that mitem_Select searches by name; it is the subjects' Predefined
		/// singleton.
		/// </summary>
		public override	PredefinedBase PredefinedIns { get { return Economic.Subjects.Import.Predefined.Instance; } }

		// Начальная настройка информационной панели
		protected override bool IsInitBottomPanel { get { return true; } }

		// Непосредственно объект текущих настроек
		protected Economic.Subjects.Import.Settings Settings { get { return m_Settings as Economic.Subjects.Import.Settings; } }


		// Сохранить данные
		public override void DataSave(ref bool result)
		{
			// CreateWho inspects the parsers on the first, last and middle name columns; if they
			// mix legal and natural name formats, the save stops with result false and the step
			// does not advance.
			IWho who = CreateWho(m_Settings.columns);

			// Проверяем ФИО
			if (who.Error)
			{
				MessageBox.Show("Поля \"Фамилия\", \"Имя\", \"Отчество\" заполнены не корректно, проверьте правильно ли выбрано их назначение.", "Некорректные данные", MessageBoxButtons.OK, MessageBoxIcon.Error);
				result = false;
				return;
			}
			// From here the save succeeds; what follows only configures the natural-person checker
			// and the static IsNaturalPerson flag.
			result = true;

			NaturalPerson_Checker subject_checker = this.Settings.natural_person_checker;

			// Legal-person names turn type-column parsing off and require all three name parts;
			// IsNaturalPerson false also lets FixParsers ask about the short name later.
			if (who.Type == "LegalPerson")
			{
				subject_checker.ParseTypePerson = false;
				subject_checker.MustHaveLastName = true;
				subject_checker.MustHaveFirstName = true;
				subject_checker.MustHaveMiddleName = true;

				ParsersForColumnForm.IsNaturalPerson = false;
			}
			else if (who.Type == "NaturalPerson")
			{
				// Natural-person names take every checker setting from the step's checkboxes.
				subject_checker.ParseTypePerson = check_NP_ParseByTypeColumn.Checked;
				subject_checker.MustHaveLastName = check_NP_must_have_LastName.Checked;
				subject_checker.MustHaveFirstName = check_NP_must_have_FirstName.Checked;
				subject_checker.MustHaveMiddleName = check_NP_must_have_MiddleName.Checked;

				ParsersForColumnForm.IsNaturalPerson = true;
			}
		}

		/// <summary>
		/// Adds a LegalPerson or NaturalPerson tag for each name column whose parsers include
		/// NamesLegalFormat or NamesNaturalFormat, then requires every tag to match the first.
		/// Example: first name with NamesNaturalFormat and last name with NamesLegalFormat gives
		/// [NaturalPerson, LegalPerson], so Error is set; with no tags the result is NaturalPerson
		/// without error.
		/// </summary>
		protected IWho CreateWho(ArrayList columns)
		{
			Who who = new Who();

			IEnumerable first_name_parser = GetParserFrom(columns, "FirstName");
			IEnumerable last_name_parser = GetParserFrom(columns, "LastName");
			IEnumerable middle_name_parser = GetParserFrom(columns, "MiddleName");

			List<string> l = new List<string>();


			// The as IList cast works because GetParserFrom returns an array, which implements
			// IList; a null result skips the column.
			if (first_name_parser != null && (first_name_parser as IList).Count > 0)
			{
				if (ExistParser(first_name_parser, typeof(NamesLegalFormat)))
				{
					l.Add("LegalPerson");
				}
				if (ExistParser(first_name_parser, typeof(NamesNaturalFormat)))
				{
					l.Add("NaturalPerson");
				}
			}

			if (last_name_parser != null && (last_name_parser as IList).Count > 0)
			{
				if (ExistParser(last_name_parser, typeof(NamesLegalFormat)))
				{
					l.Add("LegalPerson");
				}
				if (ExistParser(last_name_parser, typeof(NamesNaturalFormat)))
				{
					l.Add("NaturalPerson");
				}
			}

			if (middle_name_parser != null && (middle_name_parser as IList).Count > 0)
			{
				if (ExistParser(middle_name_parser, typeof(NamesLegalFormat)))
				{
					l.Add("LegalPerson");
				}
				if (ExistParser(middle_name_parser, typeof(NamesNaturalFormat)))
				{
					l.Add("NaturalPerson");
				}
			}

			// Three columns give at most six tags, so more than three means some column holds both
			// formats, which can never agree; the loop is skipped.
			if (l.Count > 3)
			{
				who.Error = true;
				return who;
			}

			String type = null;
			for (int i = 0; i < l.Count; i++)
			{
				if (l[i] != null)
				{
					if (type == null)
					{
						type = l[i];
					}
					else if (l[i] != type)
					{
						who.Error = true;
						return who;
					}
				}
				else
				{
					who.Error = true;
					return who;
				}
			}
			// No name column carries either format, so the type defaults to NaturalPerson.
			if (type == null)
			{
				who.Error = false;
				who.Type = "NaturalPerson";
				return who;
			}
			else
			{
				who.Type = type;
			}
			return who;
		}

		/// <summary>
		/// Returns an array copy of the parsers of the first column whose name ParsersForColumnForm
		/// recognises as the requested name part, or null when no column matches.
		/// </summary>
		private IEnumerable GetParserFrom(IList d, string name)
		{
			foreach (ColumnFormatBase f in d)
			{
				if ((ParsersForColumnForm.IsLastName(f.Name) && (name == "LastName"))
				|| (ParsersForColumnForm.IsFirstName(f.Name) && (name == "FirstName"))
				|| (ParsersForColumnForm.IsMiddleName(f.Name) && (name == "MiddleName")))
					return f.Parsers.ToArray();
			}
			return null;
		}

		#region Person parse Ext

		public bool ExistParser(IEnumerable cell, Type type)
		{
			//Условие для парсеров ФИО с выбором типа
			foreach (object item in cell)
			{
				// Exact runtime type comparison, so a subclass of type does not count as a match.
				if (item.GetType() == type)
				{
					return true;
				}
					
			}

			return false;
		}

		#endregion

		// Событие клика на столбце форматов
		protected override void EditFormatsForColumnNumber(int icol)
		{
			// The column must be the subjects' ColumnFormat or the cast throws.
			ColumnFormat column_format = (ColumnFormat) m_Settings.columns[icol];
			Subjects.Import.ParsersForColumnForm pfcf = new ParsersForColumnForm();
			
			pfcf.DataLoad(column_format);
			// The dialog's choices are written back and the grid column refreshed only when it
			// closes with OK.
			if (pfcf.ShowDialog() == DialogResult.OK)
			{
				pfcf.DataSave(column_format);
				
				UpdateColumnAfterChanging(icol);
				
			}
            
		}

		// Обработать контекстное меню по событию от заголовка столбца форматов
		protected override void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos)
		{
			// Builds the column's parser menu group by group; each parser item is checked when the
			// column already has that parser, and clicking it toggles the parser through
			// mitem_Select.
			ColumnFormatBase column_format = (ColumnFormatBase) m_Settings.columns[icol];
			//set 'selected' status
			gridFormatSelectRow(icol);
			gridPreviewSelectColumn(icol);
			System.Windows.Forms.ContextMenu cm = new System.Windows.Forms.ContextMenu();
			

			//Обычные форматы:

			MenuItem mU = new MenuItem("Обычные форматы:"); mU.Enabled = false;
			cm.MenuItems.Add(mU);
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.UsualParsers)
			{
				cm.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			
			//==========Данные об адресе:

			mU = new MenuItem("Данные об адресе:");
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.AddressParsers)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			MenuItem split = new MenuItem("-");
			mU.MenuItems.Add(split);
			// Both flags are computed from the column's current parsers before the DataFor items
			// and all later groups are created, since CreateMenuItem reads them for each item's
			// Enabled state.
			_containtsAddressType = base.NotContainsType(column_format.Parsers, "Address");
			// Names-type items are enabled only while the column already holds an Имя, Фамилия or
			// Отчество parser.
			_containsNamesType = !(NotContainsName(column_format.Parsers, "Имя")
													&& NotContainsName(column_format.Parsers, "Фамилия")
													&& NotContainsName(column_format.Parsers, "Отчество"));
			foreach (ICellParser parser in Predefined.DataFor)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			cm.MenuItems.Add(mU);
			
			//==========Разбор полной фамилии, имени и отчества:

			mU = new MenuItem("ФИО:");
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.NamesParsers)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}

			split = new MenuItem("-");
			mU.MenuItems.Add(split);

			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.NamesForParser)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}

			cm.MenuItems.Add(mU);

			//==========Паспортные данные:
			
			mU = new MenuItem("Паспортные данные:"); 
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.PassportDataParsers)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			cm.MenuItems.Add(mU);

			//==========Данные об организации:

			mU = new MenuItem("Реквизиты организации:"); 
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.RussianTaxInfoParsers)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			cm.MenuItems.Add(mU);
            //==========Банросвкие реквизиты

            mU = new MenuItem("Банковские реквизиты:");
            foreach (ICellParser parser in Economic.Subjects.Import.Predefined.BankAccountParser)
            {
                mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
            }
            cm.MenuItems.Add(mU);

            //==========Личные данные:

            mU = new MenuItem("Личные данные:");
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.PersonalDataParser)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			cm.MenuItems.Add(mU);

			//==========Данные об организации:

			mU = new MenuItem("Данные об организации:");
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.OrganizationInfoParser)
			{
				mU.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}
			cm.MenuItems.Add(mU);

			//==========Пользовательские поля:
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.CustomFieldsParser)
			{
				// One item per entry of CustomFieldsParser: its text lists the column's current
				// custom fields, or invites entering one if there are none, and a click opens
				// ShowCustomFieldForm.
				IList<ICellParser> customFields = GetCustomFields(column_format.Parsers);

				string[] colNames = new string[customFields.Count];
				for (int i = 0; i < customFields.Count; i++)
				{
					colNames[i] = customFields[i].Name;
				}
				string menuItemTex = string.Empty;
				if (customFields.Count > 0)
				{
					menuItemTex = string.Format("Пользовательские поля: {0}", string.Join(", ", colNames));
				}
				else
				{
					menuItemTex = "Ввести пользовательское поле";
				}

				MenuItem menuItem = new MenuItem(menuItemTex);

				menuItem.Click += new EventHandler(ShowCustomFieldForm);
				cm.MenuItems.Add(menuItem);
			}

			//===== Умные распознаватели
			mU = new MenuItem("Умные правила распознавания:");
			mU.Enabled = false;
            // BarBreak starts this disabled header and the smart parsers in a new menu column.
            mU.BarBreak = true;
			cm.MenuItems.Add(mU);
			
			foreach (ICellParser parser in Economic.Subjects.Import.Predefined.SmartParsers)
			{
				cm.MenuItems.Add(CreateMenuItem(parser, column_format.Parsers));
			}


			// pos is a Point passed by value, so this shift affects only where this menu appears.
			pos.Y -= 30; 	// коррекция по высоте контекстного меню 
			cm.Show(ctrl, pos);
		}

		/// <summary>
		/// Edits the custom-field parsers of the column in the format grid's current row: it
		/// proposes a field name, and on OK it keeps the other parsers in order and replaces all
		/// custom-field ones with one per name from the form.
		/// </summary>
		protected override void ShowCustomFieldForm(object o, EventArgs e)
		{
			// o is the clicked menu item; null returns without opening the form.
			if (o == null)
			{
				return;
			}

			// The column index comes from the format grid's current row, not from the menu item.
			int icol = ((DataRow)gridFormat.CurrentRow).Index;

			// получаем текущий столбец
			ColumnFormatBase column_format = (ColumnFormatBase)m_Settings.columns[icol];
			// распознаватели столбца
			IList parsers = column_format.Parsers;

			string itemText = string.Empty;
			int counter = 0;
			// Takes the source column name at position icol; with fewer names than that, itemText
			// stays empty.
			foreach (string col in m_Source.GetColumnNames())
			{
				if (counter++ == icol)
				{
					itemText = col;
					break;
				}
			}

			SetCustomFieldForm form = new SetCustomFieldForm();

			//Схоже на баг движка - не работает проверка вводимого имени пользовательского поля: старые символы на новые не заменяются.
			if (!Regex.IsMatch(itemText, UCCustomFields.CustomFieldNamePattern))
			{
				// When the whole name fails the custom-field pattern, each character that fails it
				// on its own becomes a space, so the length is kept.
				StringBuilder itemTextSb = new StringBuilder(itemText);
				for (int i = 0; i < itemTextSb.Length; i++)
				{
					if (!Regex.IsMatch(itemTextSb[i].ToString(), UCCustomFields.CustomFieldNamePattern))
					{
						itemTextSb[i] = ' ';
					}
				}
				itemText = itemTextSb.ToString();
			}

			// A previously saved CustomFieldNames value is preferred over the source column name.
			form.CustomFieldName = string.IsNullOrEmpty(column_format.CustomFieldNames) ? itemText : column_format.CustomFieldNames;

			if (form.ShowDialog() == DialogResult.OK)
			{
				// Применяем выбранные распознаватели
				IList<ICellParser> tmp = new List<ICellParser>();
				// Keeps every parser not assignable to CustomFieldFormatBase in its order, then
				// appends one CustomFieldFormat per trimmed non-empty name; blank names are
				// dropped.
				foreach (ICellParser cp in parsers)
				{
					if (!typeof(CustomFieldFormatBase).IsAssignableFrom(cp.GetType()))
					{
						tmp.Add(cp);
					}
				}

				foreach (string s in form.CustomFieldCollection)
				{
					string tmpStr = s.Trim();
					if (!string.IsNullOrEmpty(tmpStr))
					{
						tmp.Add(new Economic.Subjects.Import.CustomFieldFormat(tmpStr));
					}
				}

				// Refills the column's own list in place, so the column keeps the same Parsers
				// object.
				parsers.Clear();
				foreach (ICellParser parser in tmp)
				{
					parsers.Add(parser);
				}

				UpdateColumnAfterChanging(icol);
			}
		}

		// Создать элемент меню по распознавателю cell_parser
		protected override MenuItem CreateMenuItem(ICellParser parser, ArrayList parsers)
		{
			// The item is checked when parsers already holds this parser under Equals.
			MenuItem mi = new MenuItem(parser.Name);
			mi.Checked = parsers.Contains(parser);

			// Address-type items are enabled only while _containtsAddressType is false, Names-type
			// items only while _containsNamesType is true; other types are always enabled.
			if (parser.Type == "Address") mi.Enabled = !_containtsAddressType;
			if (parser.Type == "Names") mi.Enabled = _containsNamesType;
			
			mi.Click += new EventHandler(mitem_Select);
			return mi;
		}

		// Выбрать распознающий элемент
		protected override void mitem_Select(object sender, EventArgs e)
		{
			// Toggles the parser named by the clicked item on the current column: removes it if
			// present, otherwise adds it, keeping companion address and name entries in step.
			string name = ((MenuItem) sender).Text;

			int icol = ((DataRow)gridFormat.CurrentRow).Index;
			ColumnFormatBase column_format = (ColumnFormatBase) m_Settings.columns[icol];
			ArrayList parsers = column_format.Parsers;

			// The parser is found by the item's text, which CreateMenuItem set to parser.Name, so
			// names must be unique in the catalogue.
			ICellParser parser = PredefinedIns.TableParsers.FindParserByName(name);
			// Removal branch: parsers and column_format.Parsers are the same list, so counts below
			// see the removal.
			if (parsers.Contains(parser))
			{
				parsers.Remove(parser);
				// Adding an address part also adds the 'Юридический адрес' entry, so removing one
				// part can leave a single entry; below two, base.DeleteType clears the Address
				// type.
				if (ParsersForColumnForm.IsAddress(name))
				{
					if (column_format.Parsers.Count < 2)
					{
						base.DeleteType(parsers, "Address");
					}
				}
				else if ((parser.Type == "Address") && (NotContainsType(parsers, "Address")))
				{
					// Removing an Address-type entry when no Address type remains also deletes
					// every address-part parser via DeleteParserInfo.
					DeleteParserInfo(parsers, "Address");
				}

				// The same rule for name parts, whose companion is 'ФИО физического лица' from
				// NamesForParser.
				if(ParsersForColumnForm.IsFirstName(name) || ParsersForColumnForm.IsLastName(name) || ParsersForColumnForm.IsMiddleName(name))
				{
					if (column_format.Parsers.Count < 2)
					{
						base.DeleteType(parsers, "Names");
					}
				}
				else if ((parser.Name == "ФИО руководителя" || parser.Name == "ФИО физического лица") && (NotContainsName(parsers, "ФИО руководителя") && NotContainsName(parsers, "ФИО физического лица")))
				{
					// Once neither full-name entry remains, one parser each for first, last and
					// middle name is deleted.
					DeleteParserInfo(parsers, "FirstName");
					DeleteParserInfo(parsers, "LastName");
					DeleteParserInfo(parsers, "MiddleName");
				}
			}
			else
			{
				// Adding the first address part also adds 'Юридический адрес' from DataFor; adding
				// the first name part adds 'ФИО физического лица' from NamesForParser.
				if (ParsersForColumnForm.IsAddress(name) && NotContainsType(parsers, "Address"))
				{
					parsers.Add(PredefinedIns.TableParsers.FindParserByName("Юридический адрес", Economic.Subjects.Import.Predefined.DataFor));
				}
				else if((ParsersForColumnForm.IsFirstName(name) || ParsersForColumnForm.IsLastName(name) || ParsersForColumnForm.IsMiddleName(name)) 
					&& NotContainsType(parsers, "Names"))
				{
					parsers.Add(PredefinedIns.TableParsers.FindParserByName("ФИО физического лица", Economic.Subjects.Import.Predefined.NamesForParser));
				}

				// Parsers of other types are appended at the end.
				if ((parser.Type != "Address") && (parser.Type != "FirstName") && (parser.Type != "MiddleName") && (parser.Type != "LastName"))
		        {
		        	parsers.Add(parser);
		        }
		        else
		        {
			        // Address and name-part parsers go first: the list is saved to temp, cleared,
			        // given parser, then refilled from temp.
			        ArrayList temp = new ArrayList();
			        CopyArrayList(parsers, temp);
			        parsers.Clear();
			        parsers.Add(parser);
			        CopyArrayList(temp, parsers);
			    }
			}
			UpdateColumnAfterChanging(icol);
		}

		/// <summary>
		/// For Address, collects every address-part parser and hands them all to DeleteParser at
		/// the end; for FirstName, MiddleName or LastName, deletes only the first match and returns
		/// at once, so _parser is not enumerated further after DeleteParser runs.
		/// </summary>
		private void DeleteParserInfo(ArrayList _parser, string _type)
		{
			ArrayList item = new ArrayList();
			foreach(ICellParser parser in _parser)
			{
				switch (_type)
				{
					case "Address":
						if (ParsersForColumnForm.IsAddress(parser.Name))
						{
							item.Add(parser);
						}
						break;
					case "FirstName":
					{
						if (ParsersForColumnForm.IsFirstName(parser.Name))
						{
							item.Add(parser);
							DeleteParser(item, _parser);
							return;
						}
					}
					break;
					case "MiddleName":
					{
						if (ParsersForColumnForm.IsMiddleName(parser.Name))
						{
							item.Add(parser);
							DeleteParser(item, _parser);
							return;
						}
					}
					break;
					case "LastName":
					{
						if (ParsersForColumnForm.IsLastName(parser.Name))
						{
							item.Add(parser);
							DeleteParser(item, _parser);
							return;
						}
					}
					break;
				}
			}
			DeleteParser(item, _parser);
		}
		
		#endregion
	}

	/// <summary>
	/// Preview of one source row, parsed into both a mock natural person and a mock legal person;
	/// the type chosen at the end decides which one Item, Name and Type report.
	/// </summary>
	class SubjectPreviewRow:PreviewRowBase
	{
		#region Implementation

		internal ILegalPerson legal_person;		// юридическое лицо
		internal INaturalPerson natural_person;	// физическое лицо

		#endregion

		#region Parsing columns

		public SubjectPreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note)
		{
			this.original_row = orow;
			this.column_values_map = cvmap;

			// Создаем элементы
			this.natural_person = new Economic.Subjects.Mock.NaturalPerson();
			// Both candidates receive every applicable parse, so either can be chosen once all
			// columns are read; both also get the same note.
			this.legal_person = new Economic.Subjects.Mock.LegalPerson();

			// Статус
			status = Status.Nothing;
			((INoteable) this.legal_person).Note = note;
			((INoteable) this.natural_person).Note = note;

			// Выполняем разбор
			foreach (int i in column_values_map)
			{
				// column_values_map lists the source column indices to parse; each cell's text
				// goes through every parser of that column.
				ColumnFormatBase cf = (ColumnFormatBase) settings.columns[i];
				string value = original_row[i].ToString();

				// для чего устанавливаем список, с которым пока не работаем
				Economic.Subjects.Import.ParsersForColumnForm.typeAddress = new ArrayList();
				// typeAddress is a static list, reset just before each column's parsers run and
				// shared by all rows.
				foreach (ICellParser parser in cf.Parsers)
				{
					// A LegalPerson-type parser fills only the legal candidate and a
					// NaturalPerson-type parser only the natural one; every other type fills both.
					if (parser.Type != "LegalPerson")
						parser.ParseToItem(value,	this.natural_person);
					if (parser.Type != "NaturalPerson")
						parser.ParseToItem(value,	this.legal_person);
				}

			}
			// itypecolumn -1 means there is no person-type column, so the checker gets an empty
			// string.
			string typePerson = (itypecolumn == -1) ? "" : original_row[itypecolumn].ToString().Trim();
			bool isRightNaturalPerson = ((Economic.Subjects.Import.Settings) settings).natural_person_checker.IsRightNaturalPerson(typePerson, this.natural_person);
			// Any row the checker does not accept as a natural person becomes a legal person.
			type = (isRightNaturalPerson) ? typeof(INaturalPerson) : typeof(ILegalPerson);
		}


		/// <summary>
		/// Returns the legal candidate when the chosen type is ILegalPerson, otherwise the natural
		/// one.
		/// </summary>
		public override IEconomicItem Item { get { return (type == typeof(ILegalPerson)) ? (IEconomicItem) this.legal_person : (IEconomicItem) this.natural_person; } }


		#endregion
		#region INameable Members

		public override string Name
		{
			get
			{
				return Economic.Subjects.SubjectUtil.NameForList((ISubject) Item);
			}
		}

		#endregion

		#region IListable Members

		public override string Type
		{
			get
			{
				 // Short list label: 'орг.' for a legal person, 'физ.л.' otherwise.
				 return (type == typeof(ILegalPerson)) ? "орг." : "физ.л.";
			}
		}

		#endregion
}

	/// <summary>
	/// Parsing step that turns each source row into a SubjectPreviewRow and, before parsing, offers
	/// to reuse columns for missing name fields.
	/// </summary>
	public class Step_ParseRows :	GALRIRIX.Economic.Import.Step_ParseRowsBase
	{
		#region override

		#region ISelectPanelItem

		private ISelectPanelItem _selectPanelItemForm = null;
		protected override ISelectPanelItem DefaultSelectPanelItem
		{
			get 
			{ 
				// Created on first access and reused afterwards.
				if (_selectPanelItemForm == null)
				{
					_selectPanelItemForm = new SelectPanelItem();
				}
				return _selectPanelItemForm;
			}
		}

		#endregion

		/// <summary>
		/// allGroups is not passed on; the preview row uses only the settings, row, column map,
		/// type column and note.
		/// </summary>
		protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
		{
			return new SubjectPreviewRow(settings, orow, cvmap, itypecolumn, note);
		}


		/// <summary>
		/// When Name has no column but ShortName does, offers to parse Name from that column. Then,
		/// for legal persons with no ShortName column, offers the full-name or first-name column
		/// for ShortName.
		/// </summary>
		protected override void FixParsers()
		{
			ColumnFormatBase cf;
			if (null == m_Settings.FindColumnForParser(NameFormat.Instance))
			{
				if (null != (cf = m_Settings.FindColumnForParser(ShortNameFormat.Instance)))
				{
					if (System.Windows.Forms.DialogResult.Yes ==
						MessageBox.Show("Назначить для распознавания поля \"Наименование\" тот же столбец,\r\nчто и для \"Сокр. наименование\"?",
						"Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
						)
					{
						cf.Parsers.Add(NameFormat.Instance);
					}
				}
			}
			// Both lookups are cast to ColumnFormat; a null result stays null and skips the second
			// question below.
			ColumnFormat cfFmlName = (ColumnFormat)m_Settings.FindColumnForParser(LastFirstMiddleNameParser.Instance);
			ColumnFormat cfFirstName = (ColumnFormat) m_Settings.FindColumnForParser(FirstNameFormat.Instance);
			// IsNaturalPerson is the static flag the format step's DataSave sets.
			if (!ParsersForColumnForm.IsNaturalPerson && null == m_Settings.FindColumnForParser(ShortNameFormat.Instance)) ////добавляем условие для физ.лиц - для их не нужно ФИО: краткое - полное
			{
				 
				if (null != cfFmlName || null != cfFirstName)
				{
					if (System.Windows.Forms.DialogResult.Yes ==
						MessageBox.Show("Назначить для распознавания поля \"Сокр. наименование:\" тот же столбец,\r\nчто и для" + (null != cfFmlName ? " \"Распознать: ФИО\"?" : " \"Имя\"?"),
						"Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
						)
					{
						// The full-name column is preferred over the first-name column.
						cf = null != cfFmlName ? cfFmlName : cfFirstName;
						cf.Parsers.Add(ShortNameFormat.Instance);
						// Name is added here only if still unassigned, for example after declining
						// the first question.
						if (null == m_Settings.FindColumnForParser(NameFormat.Instance))
							cf.Parsers.Add(NameFormat.Instance);
					}
				}
			}
		}
		
		#endregion
	}

	/// <summary>
	/// Supplies one panel, Minimum2, created on first access; SelectPanel returns it for any
	/// requested type.
	/// </summary>
	public class SelectPanelItem : GALRIRIX.Economic.Import.ISelectPanelItem
	{
		#region ISelectPanelItem

		public GALRIRIX.Economic.Import.PanelItem[] Panels
		{
			get
			{
				// Lazily built once and then reused.
				if (_panels == null)
				{
					_panels = new GALRIRIX.Economic.Import.PanelItem[] { 
						new Economic.Subjects.UI.Minimum2()
					};
				}
				return _panels;
			}
		}

		/// <summary>
		/// The type argument is not used; Panels always holds one item, so First never throws.
		/// </summary>
		public PanelItem SelectPanel(Type type)
		{
			return Panels.First();
		}

		#endregion

		#region Implementation

		private GALRIRIX.Economic.Import.PanelItem[] _panels = null;

		#endregion
	}

	// Класс мастера предоставления возможности импорта юридических и физических лиц  
	public class WizardForm : GALRIRIX.Economic.Import.WizardFormBase
	{
		/// <summary>
		/// Standard wizard: builds a StepAssembly with its home set, sets the static
		/// SubjectUtil.isFullAddressed flag, then runs Init.
		/// </summary>
		public WizardForm(Economic.Import.ImportSettings import_settings) : base(import_settings, false)
		{
			// iw is assigned before Init in both constructors, since CreateImportWizard returns
			// it.
			StepAssembly ia = new StepAssembly(this.ImportSettings);
			ia.SetHome(this.ImportSettings);
			iw = ia;

			// Указываем, что отображаемые адреса должны быть полностью указанными
			SubjectUtil.isFullAddressed = true;

			Init();
		}

		/// <summary>
		/// Wraps an already built importer process; import_settings.Home must be an IESHome and
		/// Checker a LengthFieldsChecker, or the casts throw. This constructor leaves
		/// isFullAddressed unchanged.
		/// </summary>
		public WizardForm(Economic.Import.ImportSettings import_settings, Economic.Import.AbstractImporterBase process)		: base(import_settings, false)
		{
			this.iw = new Economic.Subjects.Import.StepAssembly_ExternalProcess(process, null, (IESHome) import_settings.Home, (Economic.Subjects.Smart.LengthFieldsChecker) import_settings.Checker);
			Init();
		}

		#region Overried	

		/// <summary>
		/// Returns the step assembly chosen in the constructor.
		/// </summary>
		protected override OBVEVO.Common.CS.UI.Dialogs.WizardBase  CreateImportWizard()
		{
			return iw;
		}

		#endregion Overried

		#region Implementation

		// Сборка шагов
		OBVEVO.Common.CS.UI.Dialogs.WizardBase iw;

		#endregion
	}
}
