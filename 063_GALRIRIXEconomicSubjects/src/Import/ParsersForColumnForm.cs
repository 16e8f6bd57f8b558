/*
 * Lets the user pick which cell parsers apply to one import column. Each parser group appears as a
 * CheckedListBox, one group as radio buttons on a Panel, and custom field names are typed
 * comma-separated into a text box. DataLoad fills every control from the Import.Predefined arrays,
 * ticking the parsers already in column.Parsers. DataSave clears column.Parsers and rebuilds it
 * from whatever is ticked, so DataLoad must run first. While the dialog is open, the selection
 * handlers enable the address-type list and the name-target panel and switch btnOk.DialogResult
 * between OK and None, which decides whether OK closes the form.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.Drawing;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class ParsersForColumnForm : System.Windows.Forms.Form
	{
		public static bool IsNaturalPerson = true;
		/// <summary>
		/// Static and shared by every instance: GetAddress reads it to choose which addresses to
		/// return, and LoadCheckedListBox empties it on each list load.
		/// </summary>
		public static IList typeAddress = new ArrayList();
		public ParsersForColumnForm()
		{
			InitializeComponent();
		}
		#region InitializeComponent
		#region Строки обьявления для каждого контрола
		private System.Windows.Forms.CheckedListBox clboxUsualParsers;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.CheckedListBox clboxSmartParsers;
		private System.Windows.Forms.Label lUsualFormats;
		private System.Windows.Forms.Label lSmartParsers;
		private System.Windows.Forms.Label lDataFor;
		private System.Windows.Forms.CheckedListBox clboxPassportDataParser;
		private System.Windows.Forms.Label lPassportData;
		private System.Windows.Forms.CheckedListBox clboxRussianTaxInfoParsers;
		private System.Windows.Forms.Label lRussianTaxInfo;
		private System.Windows.Forms.CheckedListBox clboxBankAccountParser;
		private System.Windows.Forms.Label lBankAccount;
		private System.Windows.Forms.CheckedListBox clboxPersonalDataParser;
		private System.Windows.Forms.Label lPersonalData;
		private System.Windows.Forms.CheckedListBox clboxOrganizationInfoParser;
		private System.Windows.Forms.Label lOrganizationInfo;
		private System.Windows.Forms.CheckedListBox clboxAdressParser;

		private System.Windows.Forms.CheckedListBox clboxDataFor;
		private System.Windows.Forms.CheckedListBox clboxNamesParser;

		#endregion

		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// Despite its prefix this is a Panel of RadioButtons, which is why the item helpers take
		/// object and branch on Panel as well as CheckedListBox.
		/// </summary>
		private System.Windows.Forms.Panel clboxNamesFor;
		private System.Windows.Forms.Label lblCustomField;
		private System.Windows.Forms.TextBox txtCustomField;
		private System.Windows.Forms.Label lblHelp;
		private System.Windows.Forms.Label label2;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// This function is called by its parent Dialog window.
		/// </summary>
		public void DataLoad(ColumnFormat column)
		{
			// Each call appends another " <Name>" suffix to the current caption.
			this.Text = this.Text + string.Format(" <{0}>", column.Name);
			#region Заполнение контролов формы
			
			// clearExists is true for every list here, so each control is emptied before it is
			// refilled.
			LoadCheckedListBox(column, clboxDataFor, Import.Predefined.DataFor,true);
			LoadCheckedListBox(column, clboxUsualParsers, Import.Predefined.UsualParsers,true);
			LoadCheckedListBox(column, clboxSmartParsers, Import.Predefined.SmartParsers,true);
			LoadCheckedListBox(column, clboxPassportDataParser, Import.Predefined.PassportDataParsers,true);
			LoadCheckedListBox(column, clboxRussianTaxInfoParsers, Import.Predefined.RussianTaxInfoParsers,true);
			LoadCheckedListBox(column, clboxBankAccountParser, Import.Predefined.BankAccountParser,true);
			LoadCheckedListBox(column, clboxPersonalDataParser, Import.Predefined.PersonalDataParser,true);
			LoadCheckedListBox(column, clboxOrganizationInfoParser, Import.Predefined.OrganizationInfoParser,true);
			LoadCheckedListBox(column, clboxNamesFor, Import.Predefined.NamesForParser,true);
			LoadCheckedListBox(column, clboxAdressParser, Import.Predefined.AddressParsers, true);
			LoadCheckedListBox(column, clboxNamesParser, Import.Predefined.NamesParsers, true);
			// The text box gets the column's own current parsers rather than a predefined set;
			// only its CustomFieldFormat entries are shown.
			LoadCheckedListBox(column, txtCustomField, column.Parsers.ToArray(typeof(ICellParser)) as ICellParser[], true);

			#endregion
		}
		/// <summary>
		/// Types are matched exactly, so subclasses and other controls are ignored. A Panel item
		/// becomes a 15 px RadioButton stacked by child count: the third one added gets Top = 2 *
		/// 15 = 30.
		/// </summary>
		private void AddItem(object control, string Value, bool ItemIsChecked)
		{
			if (control.GetType() == typeof(CheckedListBox))
			{
				((CheckedListBox)control).Items.Add(Value,ItemIsChecked);
			}
			if (control.GetType() == typeof(Panel))
			{
				int ItemHeight = 15;
				RadioButton newRadioButton = new RadioButton();
				newRadioButton.Text = Value;
				newRadioButton.Checked = ItemIsChecked;
				newRadioButton.Width = ((Panel)control).Width;
				newRadioButton.Top = ((Panel)control).Controls.Count * ItemHeight;
				newRadioButton.Height = ItemHeight;
				newRadioButton.AutoCheck = true;
				((Panel)control).Controls.Add(newRadioButton);
			}
		}
		/// <summary>
		/// Uses the same exact-type rule as AddItem; a Panel loses all its RadioButtons.
		/// </summary>
		private void ClearControl(object control)
		{
			if (control.GetType() == typeof(CheckedListBox))
			{
				((CheckedListBox)control).Items.Clear();
			}
			if (control.GetType() == typeof(Panel))
			{
				((Panel)control).Controls.Clear();
			}
		}
        #region IsAssignableFrom
        /// <summary>
        /// Matches on the parser's display name against two fixed full-name labels, not on its
        /// type.
        /// </summary>
        private bool IsName(ICellParser cellParser)
        {
            return cellParser.Name == "ФИО руководителя" || cellParser.Name == "ФИО физического лица";
        }
        /// <summary>
        /// Delegates to the static string overload, so an address parser is recognised by its Name
        /// alone.
        /// </summary>
        private bool IsAddress(ICellParser cellParser)
        {
            return IsAddress(cellParser.Name);
        }
        #endregion
		/// <summary>
		/// The text-box branch only writes text. The list branch refills the control, ticks each
		/// parser already in column.Parsers and enables the panel or list that goes with a ticked
		/// name or address parser.
		/// </summary>
		private void LoadCheckedListBox(ColumnFormat column, object control, ICellParser[] parsers, bool clearExists)
		{
			// IsAssignableFrom also accepts TextBox subclasses, unlike the exact GetType checks
			// used by the other helpers.
			if (typeof(TextBox).IsAssignableFrom(control.GetType()))
			{
				TextBox textBox = control as TextBox;
				List<string> customParsersNames = new List<string>();
				foreach (ICellParser parser in parsers)
				{
					if (typeof(CustomFieldFormat).IsAssignableFrom(parser.GetType()))
					{
						customParsersNames.Add(parser.Name);
					}
				}
				// Custom parsers A and B give "A,B"; with none, the box is set to an empty string.
				textBox.Text = string.Join(",", customParsersNames.ToArray());
			}
			else
			{ 
				#region Заполнение контролов данными из переданного объекта, а также очистка контрола
				if (clearExists) ClearControl(control);
				// This runs on every list load, so after DataLoad GetAddress returns only the
				// legal address until something adds entries.
				typeAddress.Clear();
				foreach (ICellParser parser in parsers)
				{
                    // The designer starts clboxNamesFor and clboxDataFor disabled; only a name or
                    // address parser already on the column enables them here.
                    if (IsName(parser) && column.Parsers.Contains(parser))
					{
						clboxNamesFor.Enabled = true;
					}
					else if (IsAddress(parser) && column.Parsers.Contains(parser))
					{
						clboxDataFor.Enabled = true;
					}
					AddItem(control, parser.Name, column.Parsers.Contains(parser));
					// This branch is taken only when the control was not cleared and no address
					// type is ticked yet.
					if (GetCheckedItemsCount(clboxDataFor) == 0 && !clearExists)
					{
						bool contains = column.Parsers.Contains(parser);
                        // A parser counts as a subject only when its Type is "Subject" and its Id
                        // is neither 'n' nor 'e'.
                        bool parserIsSubject = (parser.Type == "Subject" && parser.Id != 'n' && parser.Id != 'e');
                        bool controlItsSmartOrUsual = control == clboxUsualParsers || control == clboxSmartParsers;
						if (contains && parserIsSubject && controlItsSmartOrUsual)
						{
							EnableClboxDataFor();
						}
					}
				}
				#endregion
			}
		}
		/// <summary>
		/// Ticks the first address type; clboxDataFor must already contain at least one item.
		/// </summary>
		private void EnableClboxDataFor()
		{
			SetItemChecked(clboxDataFor, 0, true);
		}
		/// <summary>
		/// A CheckedListBox index is not range-checked here, while an out-of-range Panel index is
		/// silently ignored.
		/// </summary>
		private void SetItemChecked(object control, int ItemIndex, bool isChecked)
		{
			if (control.GetType() == typeof(CheckedListBox))
			{
				(control as CheckedListBox).SetItemChecked(ItemIndex, isChecked);
			}
			if (control.GetType() == typeof(Panel))
			{
				Panel panel = control as Panel;
				if (panel.Controls.Count - 1 >= ItemIndex)
				{
					((RadioButton)panel.Controls[ItemIndex]).Checked = isChecked;
				}
			}
		}
		/// <summary>
		/// Returns the empty string for an out-of-range index or an unsupported control type, which
		/// never equals a parser name in GetSelectedItems unless a parser's Name is empty.
		/// </summary>
		private string GetItemText(object control, int ItemIndex)
		{
			if (control.GetType() == typeof(CheckedListBox))
			{
				if (((CheckedListBox)control).Items.Count - 1 >= ItemIndex)
				{
					return ((CheckedListBox)control).Items[ItemIndex].ToString();
				}
			}
			else if (control.GetType() == typeof(Panel) && ((Panel)control).Controls.Count - 1 >= ItemIndex)
			{
				return ((RadioButton)((Panel)control).Controls[ItemIndex]).Text;
			}
			return string.Empty;
		}
		/// <summary>
		/// For a Panel, finds the first checked RadioButton and compares its Text with the button
		/// at ItemIndex. With buttons A, B, C and B checked, index 1 gives true and index 0 gives
		/// false; with none checked every index gives false.
		/// </summary>
		private bool GetItemChecked(object control, int ItemIndex)
		{
			if (control.GetType() == typeof(CheckedListBox))
			{
				CheckedListBox clb = control as CheckedListBox;
				if (clb.Items.Count - 1 >= ItemIndex)
				{
					return clb.CheckedItems.Contains(clb.Items[ItemIndex]);
				}
			}
			else if (control.GetType() == typeof(Panel))
			{
				Panel panel = control as Panel;
				if (panel.Controls.Count - 1 >= ItemIndex)
				{
					for (int i = 0; i < panel.Controls.Count; i++)
					{
						if (((RadioButton)panel.Controls[i]).Checked)
						{
							return ((RadioButton)panel.Controls[i]).Text == ((RadioButton)panel.Controls[ItemIndex]).Text;
						}
					}
				}
			}
			return false;
		}
		/// <summary>
		/// Exact, case-sensitive match against the plain address field labels and their
		/// "Распознать:" variants.
		/// </summary>
		public static bool IsAddress(string name)
		{
			switch (name)
			{
				case "Адрес в населённом пункте":
				case "Регион":
				case "Индекс":
				case "Населенный пункт":
				case "Улица":
				case "Номер дома":
				case "Корпус":
				case "Номер квартиры":
				case "Распознать: Адрес в населённом пункте":
				case "Распознать: Регион":
				case "Распознать: Нас. пункт":
				case "Распознать: Индекс":
				case "Распознать: Адрес полностью":
					return true;
			}
			return false; 
		}
		public static bool IsLastName(string name)
		{
			return "Фамилия" == name;
		}
		public static bool IsMiddleName(string name)
		{
			return "Отчество" == name;
		}
		public static bool IsFirstName(string name)
		{
			return "Имя" == name;
		}
		#region GetAddress
		/// <summary>
		/// Each typeAddress entry adds one address, and unknown strings fall through to the legal
		/// address. ["Почтовый адрес", "x"] yields [Address, LegalAddress]; an empty list yields
		/// [LegalAddress] alone.
		/// </summary>
		public static IList GetAddress(IFullAddressed address)
		{
			IList l = new ArrayList();
			if (typeAddress.Count == 0)
			{
				l.Add(address.LegalAddress);
				return l;
			}
			foreach (string str in typeAddress)
			{
				switch (str)
				{
                    case "Фактический адрес":
						l.Add(address.RealAddress);
						break;
					case "Почтовый адрес":
						l.Add(address.Address);
						break;
					case "Юридический адрес":
					default:
						l.Add(address.LegalAddress);
						break;
				}
			}
			return l;
		}
		#endregion
		#endregion
		#region Event handlers
        /// <summary>
        /// True when any ticked smart parser has an address label.
        /// </summary>
        private bool CheckItemAddress()
        {
            foreach (object address in clboxSmartParsers.CheckedItems)
            {
                if (IsAddress(address.ToString()))
                {
                    return true;
                }
            }
            return false;
        }
		/// <summary>
		/// Wired to the smart and address lists. b says whether any address parser is ticked in
		/// either list, and it enables or disables the address-type list. With b and no type
		/// ticked, selecting an address item auto-ticks the first type. Without b, and with no
		/// address or name item in the usual or smart lists, all types are unticked.
		/// </summary>
		private void clboxPrserType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			CheckedListBox value = (CheckedListBox)sender;
			#region Определение необходимости активности контрола clboxDataFor
			if (value.SelectedIndex >= 0)
			{
				bool b = clboxAdressParser.CheckedItems.Count > 0 || CheckItemAddress();
				clboxDataFor.Enabled = b;
				if (GetCheckedItemsCount(clboxDataFor) == 0 & b)
				{
					if (IsAddress(value.SelectedItem.ToString()))
					{
						EnableClboxDataFor();
					}
					btnOk.DialogResult = DialogResult.OK;
				}
				else if (!b)
				{
					if (!CheckedItemsFromTypePositionOrPerson(clboxUsualParsers)
						&& !CheckedItemsFromTypePositionOrPerson(clboxSmartParsers))
					{
						for (int i = 0; i < clboxDataFor.Items.Count; i++)
                        {
                            SetItemChecked(clboxDataFor, i, false);
						}
						btnOk.DialogResult = DialogResult.OK;
					}
				}
				else if (GetCheckedItemsCount(clboxDataFor) > 0 & b)
				{
					btnOk.DialogResult = DialogResult.OK;
				}
			}
			#endregion
		}
		/// <summary>
		/// Sets None, keeping the dialog open on OK, when the type ticks and the address or name
		/// ticks disagree: no type but such a parser is ticked, or a type with no such parser. The
		/// two remaining combinations set OK.
		/// </summary>
		private void clboxUsualParser_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			#region Определение необходимости деактивации кнопки OK

			bool ParserIsChecked = CheckedItemsFromTypePositionOrPerson(clboxUsualParsers) || CheckedItemsFromTypePositionOrPerson(clboxSmartParsers);
			if (GetCheckedItemsCount(clboxDataFor) == 0 &  ParserIsChecked
				|| GetCheckedItemsCount(clboxDataFor) > 0 & !ParserIsChecked)
			{
				btnOk.DialogResult = DialogResult.None;
				return;
			}

			else if (GetCheckedItemsCount(clboxDataFor) > 0 || GetCheckedItemsCount(clboxDataFor)== 0 && !ParserIsChecked)
			{
				btnOk.DialogResult = DialogResult.OK;
			}
            #endregion
		}

		/// <summary>
		/// Wired to the names list, so sender is clboxNamesParser. The target panel is enabled only
		/// while some name parser is ticked; when none is ticked, all radios are cleared.
		/// </summary>
		private void clboxNamesFor_SelectedIndexChanged(object sender, EventArgs e)
		{
			CheckedListBox value = (CheckedListBox)sender;
			#region Определение необходимости активности контрола clboxNamesFor
			if (value.SelectedIndex >= 0)
			{
				bool b = value.GetItemChecked(value.SelectedIndex);
				clboxNamesFor.Enabled = value.CheckedItems.Count > 0;
				if (!b && clboxNamesParser.CheckedItems.Count == 0)
				{
					for (int i = 0; i < clboxNamesFor.Controls.Count; i++)
					{
						SetItemChecked(clboxNamesFor, i, false);
					}
					return;
				}
				// With exactly one name parser ticked and no target radio chosen, the first radio
				// is selected by default; count stops at 1 because the loop breaks.
				if (clboxNamesParser.CheckedItems.Count == 1)
				{
					int count = 0;
					for (int i = 0; i < clboxNamesFor.Controls.Count; i++)
					{
						if ((clboxNamesFor.Controls[i] as RadioButton).Checked)
						{
							count++;
							break;
						}
					}
					if (count == 0)
					{
						SetItemChecked(clboxNamesFor, 0, true);
					}
				}
			}
			#endregion
		}
		/// <summary>
		/// Turns off the sender RadioButton if it is checked.
		/// </summary>
		private void UncheckRadioButton(object sender, System.EventArgs e)
		{
			RadioButton value = sender as RadioButton;
			if (value.Checked)
			{
				value.Checked = false;
			}
		}
		#region methods
		/// <summary>
		/// A Panel counts its checked RadioButtons; any type other than an exact CheckedListBox or
		/// Panel counts as 0.
		/// </summary>
		private int GetCheckedItemsCount(object source)
		{
			if (source.GetType() == typeof(CheckedListBox))
			{
				return (source as CheckedListBox).CheckedItems.Count;
			}
			else if (source.GetType() == typeof(Panel))
			{
				Panel panel = source as Panel;
				int count = 0;
				for (int i = 0; i < panel.Controls.Count; i++)
				{
					if ((panel.Controls[i] as RadioButton).Checked)
					{
						count++;
					}
				}
				return count;
			}
			return 0;
		}
		#endregion
        /// <summary>
        /// True if any ticked item text is an address label or a first, last or middle name label.
        /// </summary>
        private bool CheckedItemsFromTypePositionOrPerson(CheckedListBox control)
        {
            foreach (object item in control.CheckedItems)
            {
                if (IsAddress(item.ToString()))
                {
                    return true;
                }
                if (IsFirstName(item.ToString()))
                {
                    return true;
                }
                if (IsLastName(item.ToString()))
                {
                    return true;
                }
                if (IsMiddleName(item.ToString()))
                {
                    return true;
                }
            }
            return false;
        }
		#endregion
		#region GetSelectedItems
        /// <summary>
        /// In the text-box branch, countItem and parsers are ignored: "A, B,,C" adds
        /// CustomFieldFormat A, B and C. Otherwise every item at index i is compared with every
        /// parser by Name, so two parsers sharing a ticked name are both added.
        /// </summary>
        private void GetSelectedItems(ColumnFormat column, object control, int countItem, ICellParser[] parsers)
        {
            if (typeof(TextBox).IsAssignableFrom(control.GetType()))
            {
                TextBox txt = control as TextBox;
                string strCustomField = txt.Text;
                char separator = ',';
                string[] customParsersNames = strCustomField.Split(separator);
                foreach (string parserName in customParsersNames)
                {
                    string trimedName = parserName.Trim();
                    if (!string.IsNullOrEmpty(trimedName))
                    {
                        column.Parsers.Add(new CustomFieldFormat(trimedName));
                    }
                }
                return;
            }
            for (int i = 0; i < countItem; i++)
            {
                for (int j = 0; j < parsers.Length; j++)
                {
                    if (GetItemText(control, i) == parsers[j].Name && GetItemChecked(control, i))
                    {
                        column.Parsers.Add(parsers[j]);
                    }
                }
            }
        }
		#endregion
		#region DataSave
		/// <summary>
		/// Clearing first makes the result exactly the current ticks, in the order of these calls
		/// and then of each list's items.
		/// </summary>
		public void DataSave(ColumnFormat column)
		{
			#region Сбор данных из контролов формы и сохранение вних остальных параметров
			column.Parsers.Clear();
			GetSelectedItems(column, clboxDataFor, clboxDataFor.Items.Count, Import.Predefined.DataFor);
			GetSelectedItems(column, clboxUsualParsers, clboxUsualParsers.Items.Count, Import.Predefined.UsualParsers);
			GetSelectedItems(column, clboxSmartParsers, clboxSmartParsers.Items.Count, Import.Predefined.SmartParsers);
			GetSelectedItems(column, clboxPassportDataParser, clboxPassportDataParser.Items.Count, Import.Predefined.PassportDataParsers);
			GetSelectedItems(column, clboxRussianTaxInfoParsers, clboxRussianTaxInfoParsers.Items.Count, Import.Predefined.RussianTaxInfoParsers);
			GetSelectedItems(column, clboxBankAccountParser, clboxBankAccountParser.Items.Count, Import.Predefined.BankAccountParser);
			GetSelectedItems(column, clboxPersonalDataParser, clboxPersonalDataParser.Items.Count, Import.Predefined.PersonalDataParser);
			GetSelectedItems(column, clboxOrganizationInfoParser, clboxOrganizationInfoParser.Items.Count, Import.Predefined.OrganizationInfoParser);
			GetSelectedItems(column, clboxAdressParser, clboxAdressParser.Items.Count, Import.Predefined.AddressParsers);
			GetSelectedItems(column, clboxNamesParser, clboxNamesParser.Items.Count, Import.Predefined.NamesParsers);
			// The Panel's item count is its child-control count, not a list count.
			GetSelectedItems(column, clboxNamesFor, clboxNamesFor.Controls.Count, Import.Predefined.NamesForParser);
			// The count and predefined array passed here are not read, because the text-box branch
			// builds its parsers from the typed names.
			GetSelectedItems(column, txtCustomField, txtCustomField.Text.Split(',').Length, Import.Predefined.CustomFieldsParser);
			#endregion
		}
		#endregion
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.clboxUsualParsers = new System.Windows.Forms.CheckedListBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.clboxSmartParsers = new System.Windows.Forms.CheckedListBox();
            this.lUsualFormats = new System.Windows.Forms.Label();
            this.lSmartParsers = new System.Windows.Forms.Label();
            this.lDataFor = new System.Windows.Forms.Label();
            this.lPassportData = new System.Windows.Forms.Label();
            this.clboxPassportDataParser = new System.Windows.Forms.CheckedListBox();
            this.lRussianTaxInfo = new System.Windows.Forms.Label();
            this.clboxRussianTaxInfoParsers = new System.Windows.Forms.CheckedListBox();
            this.lBankAccount = new System.Windows.Forms.Label();
            this.clboxBankAccountParser = new System.Windows.Forms.CheckedListBox();
            this.lPersonalData = new System.Windows.Forms.Label();
            this.clboxPersonalDataParser = new System.Windows.Forms.CheckedListBox();
            this.lOrganizationInfo = new System.Windows.Forms.Label();
            this.clboxOrganizationInfoParser = new System.Windows.Forms.CheckedListBox();
            this.clboxAdressParser = new System.Windows.Forms.CheckedListBox();
            this.clboxNamesParser = new System.Windows.Forms.CheckedListBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.clboxNamesFor = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.clboxDataFor = new System.Windows.Forms.CheckedListBox();
            this.lblCustomField = new System.Windows.Forms.Label();
            this.txtCustomField = new System.Windows.Forms.TextBox();
            this.lblHelp = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // clboxUsualParsers
            // 
            this.clboxUsualParsers.CheckOnClick = true;
            this.clboxUsualParsers.ColumnWidth = 200;
            this.clboxUsualParsers.Location = new System.Drawing.Point(8, 21);
            this.clboxUsualParsers.Margin = new System.Windows.Forms.Padding(3, 3, 3, 7);
            this.clboxUsualParsers.Name = "clboxUsualParsers";
            this.clboxUsualParsers.Size = new System.Drawing.Size(253, 94);
            this.clboxUsualParsers.TabIndex = 1;
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOk.Location = new System.Drawing.Point(598, 400);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(88, 23);
            this.btnOk.TabIndex = 4;
            this.btnOk.Text = "ОК";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(692, 400);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Отмена";
            // 
            // clboxSmartParsers
            // 
            this.clboxSmartParsers.CheckOnClick = true;
            this.clboxSmartParsers.ColumnWidth = 200;
            this.clboxSmartParsers.Location = new System.Drawing.Point(535, 256);
            this.clboxSmartParsers.Name = "clboxSmartParsers";
            this.clboxSmartParsers.Size = new System.Drawing.Size(253, 109);
            this.clboxSmartParsers.TabIndex = 3;
            this.clboxSmartParsers.SelectedIndexChanged += new System.EventHandler(this.clboxPrserType_SelectedIndexChanged);
            // 
            // lUsualFormats
            // 
            this.lUsualFormats.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lUsualFormats.Location = new System.Drawing.Point(8, 4);
            this.lUsualFormats.Name = "lUsualFormats";
            this.lUsualFormats.Size = new System.Drawing.Size(192, 23);
            this.lUsualFormats.TabIndex = 0;
            this.lUsualFormats.Text = "Обычные форматы:";
            // 
            // lSmartParsers
            // 
            this.lSmartParsers.Location = new System.Drawing.Point(536, 241);
            this.lSmartParsers.Name = "lSmartParsers";
            this.lSmartParsers.Size = new System.Drawing.Size(192, 23);
            this.lSmartParsers.TabIndex = 2;
            this.lSmartParsers.Text = "Умные правила распознавания:";
            // 
            // lDataFor
            // 
            this.lDataFor.Location = new System.Drawing.Point(6, 154);
            this.lDataFor.Name = "lDataFor";
            this.lDataFor.Size = new System.Drawing.Size(176, 16);
            this.lDataFor.TabIndex = 6;
            this.lDataFor.Text = "Столбец содержит данные для:";
            // 
            // lPassportData
            // 
            this.lPassportData.AutoSize = true;
            this.lPassportData.Location = new System.Drawing.Point(8, 284);
            this.lPassportData.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.lPassportData.Name = "lPassportData";
            this.lPassportData.Size = new System.Drawing.Size(114, 13);
            this.lPassportData.TabIndex = 8;
            this.lPassportData.Text = "Паспортные данные:";
            // 
            // clboxPassportDataParser
            // 
            this.clboxPassportDataParser.CheckOnClick = true;
            this.clboxPassportDataParser.FormattingEnabled = true;
            this.clboxPassportDataParser.Location = new System.Drawing.Point(8, 300);
            this.clboxPassportDataParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxPassportDataParser.Name = "clboxPassportDataParser";
            this.clboxPassportDataParser.Size = new System.Drawing.Size(253, 64);
            this.clboxPassportDataParser.TabIndex = 9;
            // 
            // lRussianTaxInfo
            // 
            this.lRussianTaxInfo.AutoSize = true;
            this.lRussianTaxInfo.Location = new System.Drawing.Point(535, 5);
            this.lRussianTaxInfo.Name = "lRussianTaxInfo";
            this.lRussianTaxInfo.Size = new System.Drawing.Size(134, 13);
            this.lRussianTaxInfo.TabIndex = 10;
            this.lRussianTaxInfo.Text = "Реквизиты организации:";
            // 
            // clboxRussianTaxInfoParsers
            // 
            this.clboxRussianTaxInfoParsers.CheckOnClick = true;
            this.clboxRussianTaxInfoParsers.FormattingEnabled = true;
            this.clboxRussianTaxInfoParsers.Location = new System.Drawing.Point(535, 21);
            this.clboxRussianTaxInfoParsers.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxRussianTaxInfoParsers.Name = "clboxRussianTaxInfoParsers";
            this.clboxRussianTaxInfoParsers.Size = new System.Drawing.Size(253, 109);
            this.clboxRussianTaxInfoParsers.TabIndex = 11;
            // 
            // lBankAccount
            // 
            this.lBankAccount.AutoSize = true;
            this.lBankAccount.Location = new System.Drawing.Point(535, 137);
            this.lBankAccount.Name = "lBankAccount";
            this.lBankAccount.Size = new System.Drawing.Size(129, 13);
            this.lBankAccount.TabIndex = 12;
            this.lBankAccount.Text = "Банковские реквизиты:";
            // 
            // clboxBankAccountParser
            // 
            this.clboxBankAccountParser.CheckOnClick = true;
            this.clboxBankAccountParser.FormattingEnabled = true;
            this.clboxBankAccountParser.Location = new System.Drawing.Point(535, 153);
            this.clboxBankAccountParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxBankAccountParser.Name = "clboxBankAccountParser";
            this.clboxBankAccountParser.Size = new System.Drawing.Size(253, 79);
            this.clboxBankAccountParser.TabIndex = 13;
            // 
            // lPersonalData
            // 
            this.lPersonalData.AutoSize = true;
            this.lPersonalData.Location = new System.Drawing.Point(270, 314);
            this.lPersonalData.Name = "lPersonalData";
            this.lPersonalData.Size = new System.Drawing.Size(90, 13);
            this.lPersonalData.TabIndex = 14;
            this.lPersonalData.Text = "Личные данные:";
            // 
            // clboxPersonalDataParser
            // 
            this.clboxPersonalDataParser.CheckOnClick = true;
            this.clboxPersonalDataParser.FormattingEnabled = true;
            this.clboxPersonalDataParser.Location = new System.Drawing.Point(272, 330);
            this.clboxPersonalDataParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxPersonalDataParser.Name = "clboxPersonalDataParser";
            this.clboxPersonalDataParser.Size = new System.Drawing.Size(253, 34);
            this.clboxPersonalDataParser.TabIndex = 15;
            // 
            // lOrganizationInfo
            // 
            this.lOrganizationInfo.AutoSize = true;
            this.lOrganizationInfo.Location = new System.Drawing.Point(273, 4);
            this.lOrganizationInfo.Name = "lOrganizationInfo";
            this.lOrganizationInfo.Size = new System.Drawing.Size(134, 13);
            this.lOrganizationInfo.TabIndex = 16;
            this.lOrganizationInfo.Text = "Данные об организации:";
            // 
            // clboxOrganizationInfoParser
            // 
            this.clboxOrganizationInfoParser.CheckOnClick = true;
            this.clboxOrganizationInfoParser.FormattingEnabled = true;
            this.clboxOrganizationInfoParser.Location = new System.Drawing.Point(273, 20);
            this.clboxOrganizationInfoParser.Name = "clboxOrganizationInfoParser";
            this.clboxOrganizationInfoParser.Size = new System.Drawing.Size(253, 49);
            this.clboxOrganizationInfoParser.TabIndex = 17;
            // 
            // clboxAdressParser
            // 
            this.clboxAdressParser.CheckOnClick = true;
            this.clboxAdressParser.FormattingEnabled = true;
            this.clboxAdressParser.Location = new System.Drawing.Point(6, 20);
            this.clboxAdressParser.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.clboxAdressParser.Name = "clboxAdressParser";
            this.clboxAdressParser.Size = new System.Drawing.Size(240, 124);
            this.clboxAdressParser.TabIndex = 18;
            this.clboxAdressParser.SelectedIndexChanged += new System.EventHandler(this.clboxPrserType_SelectedIndexChanged);
            // 
            // clboxNamesParser
            // 
            this.clboxNamesParser.CheckOnClick = true;
            this.clboxNamesParser.FormattingEnabled = true;
            this.clboxNamesParser.Location = new System.Drawing.Point(6, 20);
            this.clboxNamesParser.Name = "clboxNamesParser";
            this.clboxNamesParser.Size = new System.Drawing.Size(240, 49);
            this.clboxNamesParser.TabIndex = 20;
            this.clboxNamesParser.SelectedIndexChanged += new System.EventHandler(this.clboxNamesFor_SelectedIndexChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.clboxNamesFor);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.clboxNamesParser);
            this.groupBox1.Location = new System.Drawing.Point(8, 125);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(253, 153);
            this.groupBox1.TabIndex = 23;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "ФИО";
            // 
            // clboxNamesFor
            // 
            this.clboxNamesFor.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.clboxNamesFor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.clboxNamesFor.Enabled = false;
            this.clboxNamesFor.Location = new System.Drawing.Point(9, 99);
            this.clboxNamesFor.Name = "clboxNamesFor";
            this.clboxNamesFor.Size = new System.Drawing.Size(237, 44);
            this.clboxNamesFor.TabIndex = 25;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 83);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(166, 13);
            this.label1.TabIndex = 21;
            this.label1.Text = "Столбец содержит данные для:";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.clboxDataFor);
            this.groupBox2.Controls.Add(this.clboxAdressParser);
            this.groupBox2.Controls.Add(this.lDataFor);
            this.groupBox2.Location = new System.Drawing.Point(273, 75);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(253, 229);
            this.groupBox2.TabIndex = 24;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Данные об адресе";
            // 
            // clboxDataFor
            // 
            this.clboxDataFor.CheckOnClick = true;
            this.clboxDataFor.Enabled = false;
            this.clboxDataFor.FormattingEnabled = true;
            this.clboxDataFor.Location = new System.Drawing.Point(9, 173);
            this.clboxDataFor.Name = "clboxDataFor";
            this.clboxDataFor.Size = new System.Drawing.Size(237, 49);
            this.clboxDataFor.TabIndex = 19;
            // 
            // lblCustomField
            // 
            this.lblCustomField.AutoSize = true;
            this.lblCustomField.Location = new System.Drawing.Point(5, 377);
            this.lblCustomField.Name = "lblCustomField";
            this.lblCustomField.Size = new System.Drawing.Size(55, 13);
            this.lblCustomField.TabIndex = 25;
            this.lblCustomField.Text = "Свой тип:";
            // 
            // txtCustomField
            // 
            this.txtCustomField.Location = new System.Drawing.Point(66, 374);
            this.txtCustomField.Name = "txtCustomField";
            this.txtCustomField.Size = new System.Drawing.Size(722, 20);
            this.txtCustomField.TabIndex = 26;
            this.txtCustomField.TextChanged += new System.EventHandler(this.txtCustomField_TextChanged);
            // 
            // lblHelp
            // 
            this.lblHelp.AutoSize = true;
            this.lblHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblHelp.Location = new System.Drawing.Point(63, 400);
            this.lblHelp.Name = "lblHelp";
            this.lblHelp.Size = new System.Drawing.Size(434, 13);
            this.lblHelp.TabIndex = 27;
            this.lblHelp.Text = "Для того чтобы ввести несколько названий Вы должны их записать через запятую";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.label2.Location = new System.Drawing.Point(63, 413);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(343, 13);
            this.label2.TabIndex = 28;
            this.label2.Text = "Разрешенными для ввода символами являются буквы и пробелы";
            // 
            // ParsersForColumnForm
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(792, 430);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblHelp);
            this.Controls.Add(this.txtCustomField);
            this.Controls.Add(this.lblCustomField);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.clboxOrganizationInfoParser);
            this.Controls.Add(this.lOrganizationInfo);
            this.Controls.Add(this.clboxPersonalDataParser);
            this.Controls.Add(this.lPersonalData);
            this.Controls.Add(this.clboxBankAccountParser);
            this.Controls.Add(this.lBankAccount);
            this.Controls.Add(this.clboxRussianTaxInfoParsers);
            this.Controls.Add(this.lRussianTaxInfo);
            this.Controls.Add(this.clboxPassportDataParser);
            this.Controls.Add(this.lPassportData);
            this.Controls.Add(this.clboxSmartParsers);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.clboxUsualParsers);
            this.Controls.Add(this.lUsualFormats);
            this.Controls.Add(this.lSmartParsers);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ParsersForColumnForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = " Укажите формат столбца";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Only warns when an address or name label is ticked in the address list but no address
		/// type is. Whether the form closes depends on btnOk.DialogResult, which the selection
		/// handlers set.
		/// </summary>
		private void btnOk_Click(object sender, System.EventArgs e)
		{
			if (CheckedItemsFromTypePositionOrPerson(clboxAdressParser) && GetCheckedItemsCount(clboxDataFor) == 0)
			{
                MessageBox.Show("Вы не указали тип адреса", "Не выбран тип адреса", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void txtCustomField_TextChanged(object sender, EventArgs e)
		{
			string text = txtCustomField.Text;
			if (!string.IsNullOrEmpty(text))
			{
				// The name pattern comes from UCCustomFields, so this box and that control accept
				// the same names.
				if (Regex.IsMatch(text, UCCustomFields.CustomFieldNamePattern))
				{
					txtCustomField.BackColor = Color.White;
					btnOk.Enabled = true;
				}
				else
				{
					txtCustomField.BackColor = Color.Wheat;
					btnOk.Enabled = false;
				}
				// Any exact repeat after splitting on commas, as in "a,b,a", turns the box wheat
				// and disables OK; this can override a pattern match but never re-enables OK.
				string[] words = text.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
				for (int i = 0; i < words.Length; i++)
				{
					for (int j = 0; j < words.Length; j++)
					{
						if (words[i] == words[j] && i != j)
						{
							txtCustomField.BackColor = Color.Wheat;
							btnOk.Enabled = false;
							break;
						}
					}
				}
			}
			else
			{
				// An empty box means no custom fields and is always accepted.
				txtCustomField.BackColor = Color.White;
				btnOk.Enabled = true;
			}
		
		}
    }
}
