/*
 * Dialog for choosing the cell parsers of one import column: DataLoad fills each CheckedListBox,
 * the radio-button Panel clboxNamesFor and the custom-field TextBox from a Predefined group,
 * checking entries already in column.Parsers, and DataSave clears column.Parsers and rebuilds it
 * from what is checked plus the comma-separated custom names. Shared helpers take an object and
 * branch on its exact type, CheckedListBox or Panel. Selection handlers enable the address-kind
 * list and the names-for panel and switch btnOk's DialogResult or Enabled state. DataLoad must run
 * before DataSave; with empty lists DataSave would keep only custom-field parsers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class ParsersForColumnForm : Form
  {
    public static bool IsNaturalPerson = true;
    private Button btnOk;
    private Button btnCancel;
    private CheckedListBox clboxUsualParsers;
    private CheckedListBox clboxSmartParsers;
    private Label lUsualFormats;
    private Label lSmartParsers;
    private Label lDataFor;
    private CheckedListBox clboxPassportDataParser;
    private Label lPassportData;
    private Label lRussianTaxInfo;
    private CheckedListBox clboxRussianTaxInfoParsers;
    private Label lBankAccount;
    private CheckedListBox clboxBankAccountParser;
    private Label lPersonalData;
    private CheckedListBox clboxPersonalDataParser;
    private Label lOrganizationInfo;
    private CheckedListBox clboxOrganizationInfoParser;
    private CheckedListBox clboxAdressParser;
    private CheckedListBox clboxDataFor;
    private CheckedListBox clboxNamesParser;
    /// <summary>
    /// Static, so it is shared by every form instance and by the static GetAddress, which reads its
    /// strings as address kinds; every DataLoad pass over a list or panel empties it.
    /// </summary>
    public static System.Collections.IList typeAddress = new System.Collections.ArrayList();
    private GroupBox groupBox1;
    private GroupBox groupBox2;
    private Label label1;
    /// <summary>
    /// Despite the clbox prefix this is a Panel that DataLoad fills with RadioButtons, which is why
    /// the helpers below carry a Panel branch.
    /// </summary>
    private Panel clboxNamesFor;
    private System.ComponentModel.Container components = null;
    private Label lblCustomField;
    private TextBox txtCustomField;
    private Label lblHelp;
    private Label label2;

    public ParsersForColumnForm()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Unchecks the sending radio button as soon as it reports being checked; the sender must be a
    /// RadioButton, since the cast result is used without a check.
    /// </summary>
    void ValueRadioButton_CheckedChanged(object sender, EventArgs e)
    {
      RadioButton rb = sender as RadioButton;
      if (rb.Checked)  rb.Checked = false;
    }

    /// <summary>
    /// Each call passes clear = true, so every group is refilled from scratch and the clear = false
    /// branch further down does not run from here. clboxDataFor and clboxNamesFor start disabled
    /// and are enabled here when the column already holds an address or full-name parser.
    /// </summary>
    public void DataLoad(ColumnFormat column)
    {
      // A column named Col1 turns the caption into " Укажите формат столбца <Col1>"; calling this
      // twice on one form appends the name twice.
      this.Text = this.Text + string.Format(" <{0}>", column.Name);
      DataLoad(column, clboxDataFor, Predefined.DataFor, true);
      DataLoad(column, clboxUsualParsers, Predefined.UsualParsers, true);
      DataLoad(column, clboxSmartParsers, Predefined.SmartParsers, true);
      DataLoad(column, clboxPassportDataParser, Predefined.PassportDataParsers, true);
      DataLoad(column, clboxRussianTaxInfoParsers, Predefined.RussianTaxInfoParsers, true);
      DataLoad(column, clboxBankAccountParser, Predefined.BankAccountParser, true);
      DataLoad(column, clboxPersonalDataParser, Predefined.PersonalDataParser, true);
      DataLoad(column, clboxOrganizationInfoParser, Predefined.OrganizationInfoParser, true);
      DataLoad(column, clboxNamesFor, Predefined.NamesForParser, true);
      DataLoad(column, clboxAdressParser, Predefined.AddressParsers, true);
      DataLoad(column, clboxNamesParser, Predefined.NamesParsers, true);
      // For the text box the column's own parsers are passed instead of a Predefined group, so it
      // shows the names of the CustomFieldFormat parsers the column already holds, joined by
      // commas.
      DataLoad(column, txtCustomField, column.Parsers.ToArray(typeof(ICellParser)) as ICellParser[], true);
    }


    /// <summary>
    /// Adds one entry, as a CheckedListBox item or as a RadioButton stacked under the panel's
    /// existing ones; any other control type is ignored because the test is on the exact type.
    /// </summary>
    void DataLoad(object cBox, string text, bool check)
    {
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        (cBox as CheckedListBox).Items.Add(text, check);
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        // Each button is placed at Controls.Count × 15 px, so the third button added gets Top =
        // 30.
        int radioButtonHeight = 15;
        RadioButton rButton = new RadioButton()
        {
          Text = text,
          Checked = check,
          Width = (cBox as Panel).Width,
          Top = (cBox as Panel).Controls.Count * radioButtonHeight,
          Height = radioButtonHeight,
        AutoCheck = true
        };
        (cBox as Panel).Controls.Add(rButton);
      }
    }
    /// <summary>
    /// The Panel branch removes the radio buttons made by DataLoad, so the next fill starts again
    /// at Top = 0.
    /// </summary>
    void ClearDataLoad(object cBox)
    {
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        (cBox as CheckedListBox).Items.Clear();
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        (cBox as Panel).Controls.Clear();
      }
    }
    /// <summary>
    /// True only for the two full-name parser names; when the column holds one of them the
    /// names-for panel is enabled.
    /// </summary>
    private bool GetEditNames(ICellParser item)
    {
      return item.Name == "ФИО руководителя" || item.Name == "ФИО физического лица";
    }
    private bool IsAddresPrice(ICellParser item)
    {
      return IsAddress(item.Name);
    }

    /// <summary>
    /// Loads one group: the TextBox path lists custom-field names, while the other path adds each
    /// predefined item, checked when column.Parsers contains it.
    /// </summary>
    void DataLoad(ColumnFormat column, object checkedListBox, ICellParser[] predefinedItems, bool clear)
    {
      if (typeof(TextBox).IsAssignableFrom(checkedListBox.GetType()))
      {
        TextBox tb = checkedListBox as TextBox;
        List<string> names = new List<string>();
        foreach (ICellParser p in predefinedItems)
        {
          if (typeof(CustomFieldFormat).IsAssignableFrom(p.GetType()))
          {
            names.Add(p.Name);
          }
        }
        tb.Text = string.Join(",", names.ToArray());
      }
      else
      {
        if (clear)
        {
          ClearDataLoad(checkedListBox);
        }
        // Runs on every non-text-box pass, so each pass ends with typeAddress empty.
        typeAddress.Clear();
        foreach (ICellParser item in predefinedItems)
        {
          // These branches only ever enable; nothing in this method disables the panel or the list
          // again.
          if (GetEditNames(item) && column.Parsers.Contains(item))
          {
            clboxNamesFor.Enabled = true;
          }
          else if (IsAddresPrice(item) && column.Parsers.Contains(item))
          {
            clboxDataFor.Enabled = true;
          }
          DataLoad(checkedListBox, item.Name, column.Parsers.Contains(item));

          // Runs only when the caller passes clear = false and no address kind is checked yet:
          // then a checked usual or smart parser whose Type is "Subject" and whose Id is neither
          // 'n' nor 'e' checks the first address kind by default.
          if (GetNumberChecks(clboxDataFor) == 0 && !clear)
          {
            bool predef = item.Type == "Subject" && item.Id != 'n' && item.Id != 'e';
            bool predefItemInParser = checkedListBox == clboxUsualParsers || checkedListBox == clboxSmartParsers;

            if (column.Parsers.Contains(item) &&
                predef &&
                predefItemInParser)
            {
              SettingDefaultRadioChecked();
            }
          }
        }
      }
    }

    /// <summary>
    /// Установка первого значение чекированым
    /// </summary>
    private void SettingDefaultRadioChecked()
    {
      SetItemChecked(clboxDataFor, 0, true);
    }

    #region UI interface methods
    /// <summary>
    /// Выставляет для item значение checkeed.
    /// </summary>
    void SetItemChecked(object cBox, int item, bool checkeed)
    {
      // The CheckedListBox branch hands the index straight to the control, which rejects an
      // out-of-range index with an exception, while the Panel branch silently ignores an index
      // past the last radio button.
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        CheckedListBox cbox = cBox as CheckedListBox;
        cbox.SetItemChecked(item, checkeed);
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        Panel panel = cBox as Panel;
        if (panel.Controls.Count <= item)
          return;
        (panel.Controls[item] as RadioButton).Checked = checkeed;
      }
    }

    /// <summary>
    /// Returns the entry's text, or an empty string when the index is out of range or the control
    /// is neither type.
    /// </summary>
    string GetItemText(object cBox, int item)
    {
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        if (!((cBox as CheckedListBox).Items.Count <= item))
          return (cBox as CheckedListBox).Items[item].ToString();
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        if ((cBox as Panel).Controls.Count > item)
          return ((cBox as Panel).Controls[item] as RadioButton).Text;
      }
      return string.Empty;
    }

    /// <summary>
    /// Возвращает состояние элемента item.
    /// </summary>
    bool GetItemChecked(object cBox, int item)
    {
      // For a panel the answer is whether the checked radio button has the same text as the button
      // at item: with buttons A and B and B checked, item 1 gives true and item 0 false; with none
      // checked it is false.
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        CheckedListBox cbox = (cBox as CheckedListBox);
        if (!(cbox.Items.Count <= item))
          return cbox.CheckedItems.Contains(cbox.Items[item]);
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        Panel panel = cBox as Panel;
        if (!(panel.Controls.Count <= item))
        {
          for (int i = 0; i < panel.Controls.Count; ++i)
          {
            if ((panel.Controls[i] as RadioButton).Checked)
            {
              return (panel.Controls[i] as RadioButton).Text == (panel.Controls[item] as RadioButton).Text;
            }
          }
        }
      }
      return false;
    }
    #endregion
    /// <summary>
    /// Выгрузка данных из формы.
    /// </summary>    
    void DataSave(ColumnFormat column, object checkedListBox, int count, ICellParser[] predefinedItems)
    {
      if (typeof(TextBox).IsAssignableFrom(checkedListBox.GetType()))
      {
        TextBox tb = checkedListBox as TextBox;
        foreach (string name in tb.Text.Split(','))
        {
          string trimName = name.Trim();
          if (!string.IsNullOrEmpty(trimName))
          {
            column.Parsers.Add(new CustomFieldFormat(trimName));
          }
        }
      } else
      {
        for (int i = 0; i < count; ++i)
        {
          for (int j = 0; j < predefinedItems.Length; ++j)
          {
            if (GetItemText(checkedListBox, i) == predefinedItems[j].Name && GetItemChecked(checkedListBox, i))
            {
              column.Parsers.Add(predefinedItems[j]);
            }
          }
        }
      }
    }

    /// <summary>
    /// Выгрузка данных из формы.
    /// </summary>
    public void DataSave(ColumnFormat column)
    {
      // Clearing first means the column ends up with only what the groups below produce; the call
      // order is the order in which parsers are appended.
      column.Parsers.Clear();
      DataSave(column, clboxDataFor, clboxDataFor.Items.Count, Predefined.DataFor);
      DataSave(column, clboxUsualParsers, clboxUsualParsers.Items.Count, Predefined.UsualParsers);
      DataSave(column, clboxSmartParsers, clboxSmartParsers.Items.Count, Predefined.SmartParsers);
      DataSave(column, clboxPassportDataParser, clboxPassportDataParser.Items.Count, Predefined.PassportDataParsers);
      DataSave(column, clboxRussianTaxInfoParsers, clboxRussianTaxInfoParsers.Items.Count, Predefined.RussianTaxInfoParsers);
      DataSave(column, clboxBankAccountParser, clboxBankAccountParser.Items.Count, Predefined.BankAccountParser);
      DataSave(column, clboxPersonalDataParser, clboxPersonalDataParser.Items.Count, Predefined.PersonalDataParser);
      DataSave(column, clboxOrganizationInfoParser, clboxOrganizationInfoParser.Items.Count, Predefined.OrganizationInfoParser);
      DataSave(column, clboxAdressParser, clboxAdressParser.Items.Count, Predefined.AddressParsers);
      DataSave(column, clboxNamesParser, clboxNamesParser.Items.Count, Predefined.NamesParsers);
      DataSave(column, clboxNamesFor, clboxNamesFor.Controls.Count, Predefined.NamesForParser);
      DataSave(column, txtCustomField, txtCustomField.Text.Split(',').Length, Predefined.CustomFieldsParser);
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Besides placement this wires the handlers: clboxSmartParsers and clboxAdressParser share
    /// clboxSmartParsers_SelectedIndexChanged, clboxNamesParser uses
    /// clboxDataFor_SelectedIndexChanged, and clboxNamesFor and clboxDataFor start disabled.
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
      this.clboxSmartParsers.SelectedIndexChanged += new System.EventHandler(this.clboxSmartParsers_SelectedIndexChanged);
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
      this.clboxAdressParser.SelectedIndexChanged += new System.EventHandler(this.clboxSmartParsers_SelectedIndexChanged);
      // 
      // clboxNamesParser
      // 
      this.clboxNamesParser.CheckOnClick = true;
      this.clboxNamesParser.FormattingEnabled = true;
      this.clboxNamesParser.Location = new System.Drawing.Point(6, 20);
      this.clboxNamesParser.Name = "clboxNamesParser";
      this.clboxNamesParser.Size = new System.Drawing.Size(240, 49);
      this.clboxNamesParser.TabIndex = 20;
      this.clboxNamesParser.SelectedIndexChanged += new System.EventHandler(this.clboxDataFor_SelectedIndexChanged);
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
    /// Возвращает формат распознавания адреса
    /// </summary>
    public static System.Collections.IList GetAddress(IFullAddressed address)
    {
      // Maps each string in typeAddress to one address of the subject, with unknown strings
      // falling back to the legal address; an empty typeAddress yields only LegalAddress. For
      // "Почтовый адрес" then "Фактический адрес" the result is Address, RealAddress.
      System.Collections.IList addrs = new System.Collections.ArrayList();

      if (typeAddress.Count == 0)
        addrs.Add(address.LegalAddress);
      else
        foreach (string type in typeAddress)
          switch (type)
          {
            case "Фактический адрес": addrs.Add(address.RealAddress); break;
            case "Почтовый адрес": addrs.Add(address.Address); break;
            case "Юридический адрес": addrs.Add(address.LegalAddress); break;
            default: addrs.Add(address.LegalAddress); break;
          }

      return addrs;
    }

    /// <summary>
    /// Определяет, выбран ли тип адреса
    /// </summary>
    private bool IsSelectAddress()
    {
      // True when any checked smart parser has an address name, so smart address parsers count
      // like entries of the dedicated address list.
      foreach (object type in clboxSmartParsers.CheckedItems)
      {
        if (IsAddress(type.ToString()))
        {
          return true;
        }
      }
      return false;
    }
    #region Напоминание

    /// <summary>
    /// Handles selection in both the smart and the address lists and does nothing while no entry is
    /// selected. When any address parser is checked the address-kind list is enabled, and if no
    /// kind is checked yet and the selected entry is an address parser, the first kind is checked
    /// by default.
    /// </summary>
    private void clboxSmartParsers_SelectedIndexChanged(object sender, EventArgs e)
    {
      CheckedListBox item = (CheckedListBox)sender;
      if (item.SelectedIndex < 0)
        return;

      bool isCheckAddress = clboxAdressParser.CheckedItems.Count > 0 || IsSelectAddress();

      clboxDataFor.Enabled = isCheckAddress;

      if (GetNumberChecks(clboxDataFor) == 0 && isCheckAddress)
      {
        string type = item.SelectedItem.ToString();
        if (IsAddress(type))
        {
          SettingDefaultRadioChecked();
        }
        btnOk.DialogResult = DialogResult.OK;
      }
      else if (!isCheckAddress)
      {
        // With no address parser checked, the kinds are cleared only if the usual and smart lists
        // also hold no address or name-part entry.
        if (!IsSelectChJed(clboxUsualParsers) && !IsSelectChJed(clboxSmartParsers))
        {
          for (int i = 0; i < clboxDataFor.Items.Count; ++i)
            SetItemChecked(clboxDataFor, i, false);
          btnOk.DialogResult = DialogResult.OK;
        }
      }
      else if (GetNumberChecks(clboxDataFor) > 0 && isCheckAddress)
        btnOk.DialogResult = DialogResult.OK;
    }

    /// <summary>
    /// Проверяет симвлы распознования адреса
    /// </summary>
    public static bool IsAddress(string name)
    {
      // Exact, case-sensitive match against the address parser names; any other text returns
      // false.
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

        default:
          return false;
      }
    }

    /// <summary>
    /// Определяет, является итем обозначающий фамилию
    /// </summary>
    public static bool IsLastName(string name)
    {
      return "Фамилия" == name;
    }

    /// <summary>
    /// Определяет, является итем обозначающий отчество
    /// </summary>
    public static bool IsMiddleName(string name)
    {
      return "Отчество" == name;
    }

    /// <summary>
    /// Определяет, является итем обозначающий имя
    /// </summary>
    public static bool IsFirstName(string name)
    {
      return "Имя" == name;
    }

    /// <summary>
    /// True as soon as one checked entry is an address part or a first, last or middle name; an
    /// empty list returns false.
    /// </summary>
    private bool IsSelectChJed(CheckedListBox clb)
    {
      for (int i = 0; i < clb.CheckedItems.Count; ++i)
      {
        if (IsAddress(clb.CheckedItems[i].ToString()))
        {
          return true;
        }
        if (IsFirstName(clb.CheckedItems[i].ToString()))
        {
          return true;
        }
        if (IsLastName(clb.CheckedItems[i].ToString()))
        {
          return true;
        }
        if (IsMiddleName(clb.CheckedItems[i].ToString()))
        {
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Only warns when an address parser is checked without an address kind; this handler leaves
    /// btnOk.DialogResult as the selection handlers set it.
    /// </summary>
    private void btnOk_Click(object sender, EventArgs e)
    {
      if (IsSelectChJed(clboxAdressParser) && GetNumberChecks(clboxDataFor) == 0)
      {
        MessageBox.Show("Вы не указали тип адреса", "Не выбран тип адреса", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      }
    }

    #endregion

    /// <summary>
    /// Возвращает количество не нулевых значений на checkBox
    /// </summary>
    private int GetNumberChecks(object cBox)
    {
      // Counts checked entries, for a panel by scanning its radio buttons; any other control type
      // counts as zero.
      if (cBox.GetType() == typeof(CheckedListBox))
      {
        CheckedListBox cbox = cBox as CheckedListBox;
        return cbox.CheckedItems.Count;
      }
      else if (cBox.GetType() == typeof(Panel))
      {
        Panel panel = cBox as Panel;
        int number = 0;
        for (int i = 0; i < panel.Controls.Count; ++i)
        {
          if ((panel.Controls[i] as RadioButton).Checked)
          {
            number++;
          }
        }
        return number;
      }
      return 0;
    }

    /// <summary>
    /// &amp;&amp; binds tighter than ||: DialogResult becomes None when no address kind is checked
    /// but a usual or smart address or name entry is, or when a kind is checked with no such entry;
    /// the other two cases set OK, e.g. no kinds and no such entries.
    /// </summary>
    private void clboxParsers_SelectedIndexChanged(object sender, EventArgs e)
    {
      bool isCheckUsualParsers = IsSelectChJed(clboxUsualParsers) || IsSelectChJed(clboxSmartParsers);

      if (GetNumberChecks(clboxDataFor) == 0 && isCheckUsualParsers || GetNumberChecks(clboxDataFor) > 0 && !isCheckUsualParsers)
        btnOk.DialogResult = DialogResult.None;
      else if (GetNumberChecks(clboxDataFor) > 0 || GetNumberChecks(clboxDataFor) == 0 && !isCheckUsualParsers)
        btnOk.DialogResult = DialogResult.OK;
    }

    /// <summary>
    /// Wired to clboxNamesParser. The names-for panel stays enabled while any name parser is
    /// checked; when none is left checked its radio buttons are cleared, and when exactly one is
    /// checked and no radio button is, the first is selected by default.
    /// </summary>
    private void clboxDataFor_SelectedIndexChanged(object sender, EventArgs e)
    {
      CheckedListBox item = (CheckedListBox)sender;
      if (item.SelectedIndex < 0)
        return;

      bool check = item.GetItemChecked(item.SelectedIndex);
      clboxNamesFor.Enabled = item.CheckedItems.Count > 0;
      if (!check && this.clboxNamesParser.CheckedItems.Count == 0)
        for (int i = 0; i < clboxNamesFor.Controls.Count; ++i)
          SetItemChecked(clboxNamesFor, i, false);
      else if (this.clboxNamesParser.CheckedItems.Count == 1)
      {
        // The loop only needs to know whether any radio button is checked, so it stops at the
        // first.
        int num = 0;
        for (int i = 0; i < clboxNamesFor.Controls.Count; ++i)
          if ((clboxNamesFor.Controls[i] as RadioButton).Checked)
          {
            num++;
            break;
          }

        if (num == 0)
          this.SetItemChecked(clboxNamesFor, 0, true);
      }
    }

    /// <summary>
    /// An empty box is accepted. Otherwise the whole text must match
    /// UCCustomFields.CustomFieldNamePattern, and a name repeated between commas also disables OK;
    /// names are compared untrimmed, so "a,a" is rejected but "a, a" is not.
    /// </summary>
    private void txtCustomField_TextChanged(object sender, EventArgs e)
    {
      string text = txtCustomField.Text;
      if (!string.IsNullOrEmpty(text)) {
        if (Regex.IsMatch(text, UCCustomFields.CustomFieldNamePattern)) {
          txtCustomField.BackColor = Color.White;
          btnOk.Enabled = true;
        }
        else {
          txtCustomField.BackColor = Color.Wheat;
          btnOk.Enabled = false;
        }
        // This check runs after the pattern check and can only disable, so it never undoes a
        // pattern failure.
        string[] items = text.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        for(int i = 0; i < items.Length; i++) {
          for(int j = 0; j < items.Length; j++) {
            if (items[i] == items[j] && i != j) {
              txtCustomField.BackColor = Color.Wheat;
              btnOk.Enabled = false;
            }
          }
        }
      }
      else {
        txtCustomField.BackColor = Color.White;
        btnOk.Enabled = true;
      }
    }
  }
}
