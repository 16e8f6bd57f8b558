/*
 * Edits which fields a ColumnFormat keeps in its vas collection, using a dialog of grouped checked
 * lists, a radio-button panel and a free-text box. LoadSelection fills every control from a
 * FieldRegistry array, checks the entries that vas contains, and writes the ValueListField names
 * into the text box. SaveSelection clears vas and rebuilds it from the checked entries and the
 * comma-separated text. The helpers take each control as object and branch on its runtime type, so
 * checked lists and the radio panel share one set of fill, read and check routines. Event handlers
 * enable the document list only when a chosen field needs it, set the OK button's DialogResult,
 * and flag bad or repeated custom names.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using App.Calendar.Services;
using App.Controls;
using App.Forms3;
using App.Import2;
using App.Resources;

namespace App.Lists
{
    /// <summary>
    /// Every field list is an ordinary control, and an entry is matched to its registry field only
    /// by display text. Any change to a field's Text() therefore changes which entries load as
    /// checked and which fields are saved.
    /// </summary>
    public class OptionsForm : System.Windows.Forms.Form 
    {
        #region Private Fields

        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.CheckedListBox personFieldsList;
        private System.Windows.Forms.CheckedListBox coreFieldsList;
        private System.Windows.Forms.Label coreFieldsLabel;
        private System.Windows.Forms.Label documentFieldsLabel;
        private System.Windows.Forms.Label organizationFieldsLabel;
        private System.Windows.Forms.CheckedListBox organizationFieldsList;
        private System.Windows.Forms.Label registrationFieldsLabel;
        private System.Windows.Forms.CheckedListBox registrationFieldsList;
        private System.Windows.Forms.Label identityFieldsLabel;
        private System.Windows.Forms.CheckedListBox identityFieldsList;
        private System.Windows.Forms.Label birthFieldsLabel;
        private System.Windows.Forms.CheckedListBox birthFieldsList;
        private System.Windows.Forms.Label profileFieldsLabel;
        private System.Windows.Forms.CheckedListBox profileFieldsList;
        private System.Windows.Forms.CheckedListBox addressFieldsList;
        private System.Windows.Forms.CheckedListBox extraFieldsList;
        private System.Windows.Forms.GroupBox extraGroupBox;
        private System.Windows.Forms.GroupBox addressGroupBox;
        private System.Windows.Forms.Label nameFieldsLabel;
        private System.Windows.Forms.Panel nameFieldsPanel;
        private System.Windows.Forms.CheckedListBox documentFieldsList;
        private System.Windows.Forms.Label customFieldsLabel;
        private System.Windows.Forms.TextBox customFieldsTextBox;
        private System.Windows.Forms.Label hintLabel;
        private System.Windows.Forms.Label secondHintLabel;
        private System.Windows.Forms.Label personFieldsLabel;

        #endregion

        #region Public Fields

        public static bool ValidationEnabled = true;

        /// <summary>
        /// Static, so every instance of the form and BuildOptionList share one list. FillList
        /// clears it each time it fills a list or panel.
        /// </summary>
        public static IList SelectedTokens = new ArrayList();

        #endregion

        #region Public Constructors

        public OptionsForm()
        {
            InitializeComponent();
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Unchecks the sending radio button if it is checked. The sender must be a RadioButton.
        /// </summary>
        private void UncheckRadioButton(object sender, EventArgs e)
        {
            System.Windows.Forms.RadioButton radioButton = sender as System.Windows.Forms.RadioButton;
            if (radioButton.Checked) radioButton.Checked = false;
        }

        /// <summary>
        /// Окно загружается с новыми переменными фильтра.
        /// </summary>
        public void LoadSelection(ColumnFormat format)
        {
            Text = Text + String.Format(StringTable.Bxj(), format.vaq);

            // The document list is filled first, so its items already exist when later FillList
            // calls count its checked entries or check its first item.
            FillList(format, this.documentFieldsList, FieldRegistry.DocumentFields, true);
            FillList(format, coreFieldsList, FieldRegistry.CoreFields, true);
            FillList(format, personFieldsList, FieldRegistry.PersonFields, true);
            FillList(format, organizationFieldsList, FieldRegistry.OrganizationFields, true);
            FillList(format, registrationFieldsList, FieldRegistry.RegistrationFields, true);
            FillList(format, identityFieldsList, FieldRegistry.IdentityFields, true);
            FillList(format, birthFieldsList, FieldRegistry.BirthFields, true);
            FillList(format, profileFieldsList, FieldRegistry.ProfileFields, true);
            // The name fields go into a Panel, so AddItem builds radio buttons for them instead of
            // list items.
            FillList(format, nameFieldsPanel, FieldRegistry.NameFields, true);
            FillList(format, this.addressFieldsList, FieldRegistry.FullAddressFields, true);
            FillList(format, this.extraFieldsList, FieldRegistry.ExtraFields, true);
            // All of vas is passed here, but the text box branch of FillList keeps only
            // ValueListField entries, so registry fields never show up as custom text.
            FillList(format, this.customFieldsTextBox, ((ITextDocument[])format.vas.ToArray(typeof(ITextDocument))), true);
        }

        /// <summary>
        /// Matches the exact runtime type, so subclasses of CheckedListBox or Panel and every other
        /// control are ignored. Panel entries are stacked 15 pixels apart by current child count:
        /// with two buttons already present, the third gets Top 30.
        /// </summary>
        private void AddItem(object target, string text, bool isChecked)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                ((System.Windows.Forms.CheckedListBox)target).Items.Add(text, isChecked);
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {
                int height = 15;
                System.Windows.Forms.RadioButton radioButton = new System.Windows.Forms.RadioButton
                {
                    Text = text,
                    Checked = isChecked,
                    Width = ((System.Windows.Forms.Panel)target).Width,
                    Top = ((System.Windows.Forms.Panel)target).Controls.Count * height,
                    Height = height,
                    AutoCheck = true,
                };
                ((System.Windows.Forms.Panel)target).Controls.Add(radioButton);
            }
        }

        /// <summary>
        /// Uses the same exact-type dispatch as AddItem. For a panel it removes every child
        /// control, so the radio buttons are rebuilt on the next fill.
        /// </summary>
        private void ClearItems(object target)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                ((System.Windows.Forms.CheckedListBox)target).Items.Clear();
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {
                ((System.Windows.Forms.Panel)target).Controls.Clear();
            }
        }

        /// <summary>
        /// A field counts as a name field when its text equals either of two StringTable values.
        /// Nothing else is checked.
        /// </summary>
        private bool IsNameField(ITextDocument field)
        {
            return field.Text() == StringTable.BxK() || field.Text() == StringTable.Bxk();
        }

        /// <summary>
        /// Delegates to IsRecognizedToken, so the same token set decides both this and the enabling
        /// in FieldList_SelectedIndexChanged.
        /// </summary>
        private bool IsDocumentField(ITextDocument field)
        {
            return IsRecognizedToken(field.Text());
        }

        private void FillList(ColumnFormat format, object target, ITextDocument[] fields, bool clear)
        {
            // IsAssignableFrom also accepts TextBox subclasses, while the other branches compare
            // exact types.
            if (typeof(System.Windows.Forms.TextBox).IsAssignableFrom(target.GetType()))
            {
                System.Windows.Forms.TextBox textBox = target as System.Windows.Forms.TextBox;

                System.Collections.Generic.List<string> names = new System.Collections.Generic.List<string>();
                foreach (var field in fields)
                {
                    if (typeof(ValueListField).IsAssignableFrom(field.GetType()))
                    {
                        names.Add(field.Text());
                    }
                }
                // Names are joined with the StringTable.Pf() separator. CollectSelection later
                // splits the box text on commas.
                textBox.Text = String.Join(StringTable.Pf(), names.ToArray());
            }
            else
            {
                if (clear)
                    ClearItems(target);

                SelectedTokens.Clear();

                foreach (var field in fields)
                {
                    // These enables are tested for every field of every list, not only the name
                    // and document lists. A person field with recognized text that is present in
                    // vas, for example, enables documentFieldsList while personFieldsList is being
                    // filled. Both controls start disabled, and nothing here disables them again.
                    if (IsNameField(field) && format.vas.Contains(field))
                    {
                        nameFieldsPanel.Enabled = true;
                    }
                    else if (IsDocumentField(field) && format.vas.Contains(field))
                    {
                        documentFieldsList.Enabled = true;
                    }

                    // The entry starts checked only when vas already contains this field.
                    AddItem(target, field.Text(), format.vas.Contains(field));

                    // Runs only when clear is false and no document entry is checked. The first
                    // document entry is then checked if the field is in vas, has title BxL, has an
                    // encoding other than 'n' or 'e', and is being added to the core or person
                    // list.
                    if (CountChecked(this.documentFieldsList) == 0 && !clear)
                    {
                        bool isMatchingField = field.Title() == StringTable.BxL() && field.Encoding() != 'n' && field.Encoding() != 'e';
                        bool isPersonList = target == coreFieldsList || target == personFieldsList;

                        if (format.vas.Contains(field) && isMatchingField && isPersonList)
                            CheckFirstDocument();
                    }
                }
            }
        }

        private void CheckFirstDocument()
        {
            SetItemChecked(this.documentFieldsList, 0, true);
        }

        /// <summary>
        /// For a panel, the index is bounds-checked before the child is cast to RadioButton. For a
        /// CheckedListBox, an out-of-range index is passed straight to SetItemChecked.
        /// </summary>
        private void SetItemChecked(object target, int index, bool isChecked)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                (target as System.Windows.Forms.CheckedListBox).SetItemChecked(index, isChecked);
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {
                System.Windows.Forms.Panel panel = target as System.Windows.Forms.Panel;
                if (panel.Controls.Count - 1 >= index)
                {
                    ((System.Windows.Forms.RadioButton)panel.Controls[index]).Checked = isChecked;
                }
            }
        }

        /// <summary>
        /// Returns the empty string when the index is past the end or the control type is not
        /// handled. In that case CollectSelection's text comparison does not pick that item.
        /// </summary>
        private String GetItemText(object target, int index)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                if (((System.Windows.Forms.CheckedListBox)target).Items.Count - 1 >= index)
                    return ((System.Windows.Forms.CheckedListBox)target).Items[index].ToString();
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {

                if (((System.Windows.Forms.Panel)target).Controls.Count - 1 >= index)
                    return ((System.Windows.Forms.RadioButton)((System.Windows.Forms.Panel)target).Controls[index]).Text;
            }
            return String.Empty;
        }

        private bool IsItemChecked(object target, int index)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                System.Windows.Forms.CheckedListBox list = target as System.Windows.Forms.CheckedListBox;
                if (list.Items.Count - 1 >= index)
                    return list.CheckedItems.Contains(list.Items[index]);
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {
                System.Windows.Forms.Panel panel = target as System.Windows.Forms.Panel;
                // For a panel, only the first checked button is compared with the button at index,
                // by text. With A, B, C where B is checked, index 1 gives true and index 2
                // compares "B" with "C" and gives false.
                if (panel.Controls.Count - 1 >= index)
                {
                    for (int i = 0; i < panel.Controls.Count; i++)
                    {
                        if (((System.Windows.Forms.RadioButton)panel.Controls[i]).Checked)
                        {
                            return ((System.Windows.Forms.RadioButton)panel.Controls[i]).Text == ((System.Windows.Forms.RadioButton)panel.Controls[index]).Text;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Each item is checked against every field of the array by text. If two fields share the
        /// displayed text, both are added when that item is checked. A checked entry whose text
        /// matches no field adds nothing.
        /// </summary>
        private void CollectSelection(ColumnFormat format, object source, int count, ITextDocument[] fields)
        {
            if (typeof(System.Windows.Forms.TextBox).IsAssignableFrom(source.GetType()))
            {
                // Each comma part is trimmed and empty parts are skipped, so " a , ,b" adds
                // ValueListFields "a" and "b". The count and fields arguments play no part here.
                foreach (string part in (source as System.Windows.Forms.TextBox).Text.Split(new char[] { ',' }))
                {
                    string name = part.Trim();
                    if (String.IsNullOrEmpty(name) == false)
                    {
                        format.vas.Add(new ValueListField(name));
                    }
                }
            }
            else
            {
                for (int itemIndex = 0; itemIndex < count; itemIndex++)
                {
                    for (int fieldIndex = 0; fieldIndex < fields.Length; fieldIndex++)
                    {
                        if (GetItemText(source, itemIndex) == fields[fieldIndex].Text() && IsItemChecked(source, itemIndex))
                        {
                            format.vas.Add(fields[fieldIndex]);
                        }
                    }
                }
            }
        }

        public void SaveSelection(ColumnFormat format)
        {
            // vas is cleared first, so unchecked fields drop out and the rebuilt order follows the
            // calls below: document, core, person and so on, then name, then custom names last.
            format.vas.Clear();

            CollectSelection(format, this.documentFieldsList, this.documentFieldsList.Items.Count, FieldRegistry.DocumentFields);
            CollectSelection(format, coreFieldsList, coreFieldsList.Items.Count, FieldRegistry.CoreFields);
            CollectSelection(format, personFieldsList, personFieldsList.Items.Count, FieldRegistry.PersonFields);
            CollectSelection(format, organizationFieldsList, organizationFieldsList.Items.Count, FieldRegistry.OrganizationFields);
            CollectSelection(format, registrationFieldsList, registrationFieldsList.Items.Count, FieldRegistry.RegistrationFields);
            CollectSelection(format, identityFieldsList, identityFieldsList.Items.Count, FieldRegistry.IdentityFields);
            CollectSelection(format, birthFieldsList, birthFieldsList.Items.Count, FieldRegistry.BirthFields);
            CollectSelection(format, profileFieldsList, profileFieldsList.Items.Count, FieldRegistry.ProfileFields);
            CollectSelection(format, this.addressFieldsList, this.addressFieldsList.Items.Count, FieldRegistry.FullAddressFields);
            CollectSelection(format, this.extraFieldsList, this.extraFieldsList.Items.Count, FieldRegistry.ExtraFields);
            CollectSelection(format, nameFieldsPanel, nameFieldsPanel.Controls.Count, FieldRegistry.NameFields);
            // This count is the number of comma parts, but the text box branch reads the text
            // itself.
            CollectSelection(format, this.customFieldsTextBox, this.customFieldsTextBox.Text.Split(new char[] { ',' }).Length, FieldRegistry.DefaultFieldsList);
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// components is disposed only when disposing is true and it was created. The base Form
        /// then releases its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null ) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Builds the controls, their positions and tab order, and wires the handlers. OK and
        /// Cancel carry DialogResult values and act as the form's AcceptButton and CancelButton.
        /// documentFieldsList and nameFieldsPanel start disabled. SuspendLayout and ResumeLayout
        /// group the layout passes while controls are added.
        /// </summary>
        private void InitializeComponent() {
            this.coreFieldsList = new System.Windows.Forms.CheckedListBox();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.personFieldsList = new System.Windows.Forms.CheckedListBox();
            this.coreFieldsLabel = new System.Windows.Forms.Label();
            this.personFieldsLabel = new System.Windows.Forms.Label();
            this.documentFieldsLabel = new System.Windows.Forms.Label();
            this.organizationFieldsLabel = new System.Windows.Forms.Label();
            this.organizationFieldsList = new System.Windows.Forms.CheckedListBox();
            this.registrationFieldsLabel = new System.Windows.Forms.Label();
            this.registrationFieldsList = new System.Windows.Forms.CheckedListBox();
            this.identityFieldsLabel = new System.Windows.Forms.Label();
            this.identityFieldsList = new System.Windows.Forms.CheckedListBox();
            this.birthFieldsLabel = new System.Windows.Forms.Label();
            this.birthFieldsList = new System.Windows.Forms.CheckedListBox();
            this.profileFieldsLabel = new System.Windows.Forms.Label();
            this.profileFieldsList = new System.Windows.Forms.CheckedListBox();
            this.addressFieldsList = new System.Windows.Forms.CheckedListBox();
            this.extraFieldsList = new System.Windows.Forms.CheckedListBox();
            this.extraGroupBox = new System.Windows.Forms.GroupBox();
            this.nameFieldsPanel = new System.Windows.Forms.Panel();
            this.nameFieldsLabel = new System.Windows.Forms.Label();
            this.addressGroupBox = new System.Windows.Forms.GroupBox();
            this.documentFieldsList = new System.Windows.Forms.CheckedListBox();
            this.customFieldsLabel = new System.Windows.Forms.Label();
            this.customFieldsTextBox = new System.Windows.Forms.TextBox();
            this.hintLabel = new System.Windows.Forms.Label();
            this.secondHintLabel = new System.Windows.Forms.Label();
            this.extraGroupBox.SuspendLayout();
            this.addressGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // coreFieldsList
            // 
            this.coreFieldsList.CheckOnClick = true;
            this.coreFieldsList.ColumnWidth = 200;
            this.coreFieldsList.Location = new System.Drawing.Point(8, 21);
            this.coreFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 7);
            this.coreFieldsList.Name = StringTable.Bxl();
            this.coreFieldsList.Size = new System.Drawing.Size(253, 94);
            this.coreFieldsList.TabIndex = 1;
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.okButton.Location = new System.Drawing.Point(598, 400);
            this.okButton.Name = StringTable.CachedString864();
            this.okButton.Size = new System.Drawing.Size(88, 23);
            this.okButton.TabIndex = 4;
            this.okButton.Text = StringTable.CachedString865();
            this.okButton.Click += new System.EventHandler(this.OkButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cancelButton.Location = new System.Drawing.Point(692, 400);
            this.cancelButton.Name = StringTable.bV();
            this.cancelButton.Size = new System.Drawing.Size(88, 23);
            this.cancelButton.TabIndex = 5;
            this.cancelButton.Text = StringTable.CachedString792();
            // 
            // personFieldsList
            // 
            this.personFieldsList.CheckOnClick = true;
            this.personFieldsList.ColumnWidth = 200;
            this.personFieldsList.Location = new System.Drawing.Point(535, 256);
            this.personFieldsList.Name = StringTable.BxM();
            this.personFieldsList.Size = new System.Drawing.Size(253, 109);
            this.personFieldsList.TabIndex = 3;
            this.personFieldsList.SelectedIndexChanged += new System.EventHandler(this.FieldList_SelectedIndexChanged);
            // 
            // coreFieldsLabel
            // 
            this.coreFieldsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.coreFieldsLabel.Location = new System.Drawing.Point(8, 4);
            this.coreFieldsLabel.Name = StringTable.Bxm();
            this.coreFieldsLabel.Size = new System.Drawing.Size(192, 23);
            this.coreFieldsLabel.TabIndex = 0;
            this.coreFieldsLabel.Text = StringTable.BxN();
            // 
            // personFieldsLabel
            // 
            this.personFieldsLabel.Location = new System.Drawing.Point(536, 241);
            this.personFieldsLabel.Name = StringTable.Bxn();
            this.personFieldsLabel.Size = new System.Drawing.Size(192, 23);
            this.personFieldsLabel.TabIndex = 2;
            this.personFieldsLabel.Text = StringTable.BxO();
            // 
            // documentFieldsLabel
            // 
            this.documentFieldsLabel.Location = new System.Drawing.Point(6, 154);
            this.documentFieldsLabel.Name = StringTable.Bxo();
            this.documentFieldsLabel.Size = new System.Drawing.Size(176, 16);
            this.documentFieldsLabel.TabIndex = 6;
            this.documentFieldsLabel.Text = StringTable.BxP();
            // 
            // organizationFieldsLabel
            // 
            this.organizationFieldsLabel.AutoSize = true;
            this.organizationFieldsLabel.Location = new System.Drawing.Point(8, 284);
            this.organizationFieldsLabel.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.organizationFieldsLabel.Name = StringTable.Bxp();
            this.organizationFieldsLabel.Size = new System.Drawing.Size(114, 13);
            this.organizationFieldsLabel.TabIndex = 8;
            this.organizationFieldsLabel.Text = StringTable.BxQ();
            // 
            // organizationFieldsList
            // 
            this.organizationFieldsList.CheckOnClick = true;
            this.organizationFieldsList.FormattingEnabled = true;
            this.organizationFieldsList.Location = new System.Drawing.Point(8, 300);
            this.organizationFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.organizationFieldsList.Name = StringTable.Bxq();
            this.organizationFieldsList.Size = new System.Drawing.Size(253, 64);
            this.organizationFieldsList.TabIndex = 9;
            // 
            // registrationFieldsLabel
            // 
            this.registrationFieldsLabel.AutoSize = true;
            this.registrationFieldsLabel.Location = new System.Drawing.Point(535, 5);
            this.registrationFieldsLabel.Name = StringTable.BxR();
            this.registrationFieldsLabel.Size = new System.Drawing.Size(134, 13);
            this.registrationFieldsLabel.TabIndex = 10;
            this.registrationFieldsLabel.Text = StringTable.Bxr();
            // 
            // registrationFieldsList
            // 
            this.registrationFieldsList.CheckOnClick = true;
            this.registrationFieldsList.FormattingEnabled = true;
            this.registrationFieldsList.Location = new System.Drawing.Point(535, 21);
            this.registrationFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.registrationFieldsList.Name = StringTable.BxS();
            this.registrationFieldsList.Size = new System.Drawing.Size(253, 109);
            this.registrationFieldsList.TabIndex = 11;
            // 
            // identityFieldsLabel
            // 
            this.identityFieldsLabel.AutoSize = true;
            this.identityFieldsLabel.Location = new System.Drawing.Point(535, 137);
            this.identityFieldsLabel.Name = StringTable.Bxs();
            this.identityFieldsLabel.Size = new System.Drawing.Size(129, 13);
            this.identityFieldsLabel.TabIndex = 12;
            this.identityFieldsLabel.Text = StringTable.BxT();
            // 
            // identityFieldsList
            // 
            this.identityFieldsList.CheckOnClick = true;
            this.identityFieldsList.FormattingEnabled = true;
            this.identityFieldsList.Location = new System.Drawing.Point(535, 153);
            this.identityFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.identityFieldsList.Name = StringTable.Bxt();
            this.identityFieldsList.Size = new System.Drawing.Size(253, 79);
            this.identityFieldsList.TabIndex = 13;
            // 
            // birthFieldsLabel
            // 
            this.birthFieldsLabel.AutoSize = true;
            this.birthFieldsLabel.Location = new System.Drawing.Point(270, 314);
            this.birthFieldsLabel.Name = StringTable.BxU();
            this.birthFieldsLabel.Size = new System.Drawing.Size(90, 13);
            this.birthFieldsLabel.TabIndex = 14;
            this.birthFieldsLabel.Text = StringTable.Bxu();
            // 
            // birthFieldsList
            // 
            this.birthFieldsList.CheckOnClick = true;
            this.birthFieldsList.FormattingEnabled = true;
            this.birthFieldsList.Location = new System.Drawing.Point(272, 330);
            this.birthFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.birthFieldsList.Name = StringTable.BxV();
            this.birthFieldsList.Size = new System.Drawing.Size(253, 34);
            this.birthFieldsList.TabIndex = 15;
            // 
            // profileFieldsLabel
            // 
            this.profileFieldsLabel.AutoSize = true;
            this.profileFieldsLabel.Location = new System.Drawing.Point(273, 4);
            this.profileFieldsLabel.Name = StringTable.Bxv();
            this.profileFieldsLabel.Size = new System.Drawing.Size(134, 13);
            this.profileFieldsLabel.TabIndex = 16;
            this.profileFieldsLabel.Text = StringTable.BxW();
            // 
            // profileFieldsList
            // 
            this.profileFieldsList.CheckOnClick = true;
            this.profileFieldsList.FormattingEnabled = true;
            this.profileFieldsList.Location = new System.Drawing.Point(273, 20);
            this.profileFieldsList.Name = StringTable.Bxw();
            this.profileFieldsList.Size = new System.Drawing.Size(253, 49);
            this.profileFieldsList.TabIndex = 17;
            // 
            // addressFieldsList
            // 
            this.addressFieldsList.CheckOnClick = true;
            this.addressFieldsList.FormattingEnabled = true;
            this.addressFieldsList.Location = new System.Drawing.Point(6, 20);
            this.addressFieldsList.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.addressFieldsList.Name = StringTable.BxX();
            this.addressFieldsList.Size = new System.Drawing.Size(240, 124);
            this.addressFieldsList.TabIndex = 18;
            this.addressFieldsList.SelectedIndexChanged += new System.EventHandler(this.FieldList_SelectedIndexChanged);
            // 
            // extraFieldsList
            // 
            this.extraFieldsList.CheckOnClick = true;
            this.extraFieldsList.FormattingEnabled = true;
            this.extraFieldsList.Location = new System.Drawing.Point(6, 20);
            this.extraFieldsList.Name = StringTable.Bxx();
            this.extraFieldsList.Size = new System.Drawing.Size(240, 49);
            this.extraFieldsList.TabIndex = 20;
            this.extraFieldsList.SelectedIndexChanged += new System.EventHandler(this.ExtraFieldsList_SelectedIndexChanged);
            // 
            // extraGroupBox
            // 
            this.extraGroupBox.Controls.Add(this.nameFieldsPanel);
            this.extraGroupBox.Controls.Add(this.nameFieldsLabel);
            this.extraGroupBox.Controls.Add(this.extraFieldsList);
            this.extraGroupBox.Location = new System.Drawing.Point(8, 125);
            this.extraGroupBox.Name = StringTable.BAv();
            this.extraGroupBox.Size = new System.Drawing.Size(253, 153);
            this.extraGroupBox.TabIndex = 23;
            this.extraGroupBox.TabStop = false;
            this.extraGroupBox.Text = StringTable.Bwh();
            // 
            // nameFieldsPanel
            // 
            this.nameFieldsPanel.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            this.nameFieldsPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.nameFieldsPanel.Enabled = false;
            this.nameFieldsPanel.Location = new System.Drawing.Point(9, 99);
            this.nameFieldsPanel.Name = StringTable.BxY();
            this.nameFieldsPanel.Size = new System.Drawing.Size(237, 44);
            this.nameFieldsPanel.TabIndex = 25;
            // 
            // nameFieldsLabel
            // 
            this.nameFieldsLabel.AutoSize = true;
            this.nameFieldsLabel.Location = new System.Drawing.Point(6, 83);
            this.nameFieldsLabel.Name = StringTable.bT();
            this.nameFieldsLabel.Size = new System.Drawing.Size(166, 13);
            this.nameFieldsLabel.TabIndex = 21;
            this.nameFieldsLabel.Text = StringTable.BxP();
            // 
            // addressGroupBox
            // 
            this.addressGroupBox.Controls.Add(this.documentFieldsList);
            this.addressGroupBox.Controls.Add(this.addressFieldsList);
            this.addressGroupBox.Controls.Add(this.documentFieldsLabel);
            this.addressGroupBox.Location = new System.Drawing.Point(273, 75);
            this.addressGroupBox.Name = StringTable.Bxy();
            this.addressGroupBox.Size = new System.Drawing.Size(253, 229);
            this.addressGroupBox.TabIndex = 24;
            this.addressGroupBox.TabStop = false;
            this.addressGroupBox.Text = StringTable.BxZ();
            // 
            // documentFieldsList
            // 
            this.documentFieldsList.CheckOnClick = true;
            this.documentFieldsList.Enabled = false;
            this.documentFieldsList.FormattingEnabled = true;
            this.documentFieldsList.Location = new System.Drawing.Point(9, 173);
            this.documentFieldsList.Name = StringTable.Bxz();
            this.documentFieldsList.Size = new System.Drawing.Size(237, 49);
            this.documentFieldsList.TabIndex = 19;
            // 
            // customFieldsLabel
            // 
            this.customFieldsLabel.AutoSize = true;
            this.customFieldsLabel.Location = new System.Drawing.Point(5, 377);
            this.customFieldsLabel.Name = StringTable.BYA();
            this.customFieldsLabel.Size = new System.Drawing.Size(55, 13);
            this.customFieldsLabel.TabIndex = 25;
            this.customFieldsLabel.Text = StringTable.BYa();
            // 
            // customFieldsTextBox
            // 
            this.customFieldsTextBox.Location = new System.Drawing.Point(66, 374);
            this.customFieldsTextBox.Name = StringTable.BYB();
            this.customFieldsTextBox.Size = new System.Drawing.Size(722, 20);
            this.customFieldsTextBox.TabIndex = 26;
            this.customFieldsTextBox.TextChanged += new System.EventHandler(this.CustomFieldsTextBox_TextChanged);
            // 
            // hintLabel
            // 
            this.hintLabel.AutoSize = true;
            this.hintLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.hintLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.hintLabel.Location = new System.Drawing.Point(63, 400);
            this.hintLabel.Name = StringTable.BYb();
            this.hintLabel.Size = new System.Drawing.Size(434, 13);
            this.hintLabel.TabIndex = 27;
            this.hintLabel.Text = StringTable.BYC();
            // 
            // secondHintLabel
            // 
            this.secondHintLabel.AutoSize = true;
            this.secondHintLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.secondHintLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.secondHintLabel.Location = new System.Drawing.Point(63, 413);
            this.secondHintLabel.Name = StringTable.CachedString938();
            this.secondHintLabel.Size = new System.Drawing.Size(343, 13);
            this.secondHintLabel.TabIndex = 28;
            this.secondHintLabel.Text = StringTable.BYc();
            // 
            // OptionsForm
            // 
            this.AcceptButton = this.okButton;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(792, 430);
            this.Controls.Add(this.secondHintLabel);
            this.Controls.Add(this.hintLabel);
            this.Controls.Add(this.customFieldsTextBox);
            this.Controls.Add(this.customFieldsLabel);
            this.Controls.Add(this.addressGroupBox);
            this.Controls.Add(this.extraGroupBox);
            this.Controls.Add(this.profileFieldsList);
            this.Controls.Add(this.profileFieldsLabel);
            this.Controls.Add(this.birthFieldsList);
            this.Controls.Add(this.birthFieldsLabel);
            this.Controls.Add(this.identityFieldsList);
            this.Controls.Add(this.identityFieldsLabel);
            this.Controls.Add(this.registrationFieldsList);
            this.Controls.Add(this.registrationFieldsLabel);
            this.Controls.Add(this.organizationFieldsList);
            this.Controls.Add(this.organizationFieldsLabel);
            this.Controls.Add(this.personFieldsList);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.coreFieldsList);
            this.Controls.Add(this.coreFieldsLabel);
            this.Controls.Add(this.personFieldsLabel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = StringTable.BYD();
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = StringTable.BYd();
            this.extraGroupBox.ResumeLayout(false);
            this.extraGroupBox.PerformLayout();
            this.addressGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Returns one entry per token in SelectedTokens, or a single source.D() when the list is
        /// empty. The choice between source.d(), source.c() and source.D() depends only on whether
        /// the token equals BYE, BYe or neither. Elements must be strings, since the foreach casts
        /// each one.
        /// </summary>
        public static IList BuildOptionList(OptionSource source)
        {
            IList options = new ArrayList();
            if (SelectedTokens.Count == 0)
            {
                options.Add(source.D());
            }
            else
            {
                foreach (string token in SelectedTokens)
                {
                    if (token == StringTable.BYE())
                    {
                        options.Add(source.d());
                    }
                    else if (token == StringTable.BYe())
                    {
                        options.Add(source.c());
                    }
                    else
                    {
                        options.Add(source.D());
                    }
                }
            }

            return options;
        }

        /// <summary>
        /// Looks only at checked entries of personFieldsList and stops at the first recognized
        /// token.
        /// </summary>
        private bool HasRecognizedPersonField()
        {
            foreach (object item in personFieldsList.CheckedItems)
            {
                if (IsRecognizedToken(item.ToString()))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Wired to the person and address lists. A document is needed when any address entry is
        /// checked or a checked person entry is a recognized token. That need sets
        /// documentFieldsList.Enabled before OK's DialogResult is chosen.
        /// </summary>
        private void FieldList_SelectedIndexChanged(object sender, EventArgs e)
        {
            CheckedListBox list = (CheckedListBox)sender;
            if (list.SelectedIndex >= 0)
            {
                bool needsDocument = addressFieldsList.CheckedItems.Count > 0 || HasRecognizedPersonField();

                documentFieldsList.Enabled = needsDocument;

                // With nothing checked in the document list, the first document is checked only if
                // the clicked item itself is a recognized token. OK is set either way.
                if (CountChecked(this.documentFieldsList) == 0 && needsDocument)
                {
                    if (IsRecognizedToken(list.SelectedItem.ToString()))
                    {
                        CheckFirstDocument();

                    }

                    okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
                else if (needsDocument == false)
                {
                    // When no document is needed and neither the core nor the person list holds a
                    // special token, every document entry is unchecked so none survive into
                    // SaveSelection.
                    if (HasSpecialItemChecked(coreFieldsList) == false && HasSpecialItemChecked(personFieldsList) == false)
                    {
                        for (int i = 0; i < documentFieldsList.Items.Count; i++)
                        {
                            SetItemChecked(documentFieldsList, i, false);
                        }

                        okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
                    }
                }
                else if (CountChecked(documentFieldsList) > 0 && needsDocument)
                {
                    okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
            }
        }

        /// <summary>
        /// True only for exact, case-sensitive equality with one of thirteen StringTable values.
        /// </summary>
        public static bool IsRecognizedToken(string token)
        {
            if (token == StringTable.BYf() ||
                token == StringTable.BiO() ||
                token == StringTable.Bin() ||
                token == StringTable.BYG() ||
                token == StringTable.BYg() ||
                token == StringTable.BYH() ||
                token == StringTable.BYh() ||
                token == StringTable.BYI() ||
                token == StringTable.BYi() ||
                token == StringTable.BYJ() ||
                token == StringTable.BYj() ||
                token == StringTable.BYK() ||
                token == StringTable.BYk())
            {
                return true;
            }
            return false;
        }

        public static bool IsFirstToken(string token)
        {
            if (StringTable.BwJ() == token)
                return true;
            return false;
        }

        public static bool IsSecondToken(string token)
        {
            if ((StringTable.Bwi() == token))
                return true;
            return false;
        }

        public static bool IsThirdToken(string token)
        {
            if (StringTable.BwI() == token)
                return true;
            return false;
        }

        /// <summary>
        /// An entry is special when it is a recognized token or equals the first, second or third
        /// single token. The first such checked entry ends the scan.
        /// </summary>
        private bool HasSpecialItemChecked(CheckedListBox list)
        {
            for (int i = 0; i < list.CheckedItems.Count; i++)
            {
                if (IsRecognizedToken(list.CheckedItems[i].ToString()))
                {
                    return true;
                }
                if (IsThirdToken(list.CheckedItems[i].ToString()))
                {
                    return true;
                }
                if (IsFirstToken(list.CheckedItems[i].ToString()))
                {
                    return true;
                }
                if (IsSecondToken(list.CheckedItems[i].ToString()))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Only shows a warning when the address list holds a special entry and no document is
        /// checked. The button's DialogResult is left as the other handlers set it.
        /// </summary>
        private void OkButton_Click(object sender, EventArgs e)
        {
            if (HasSpecialItemChecked(addressFieldsList) == true && CountChecked(this.documentFieldsList) == 0)
            {
                MessageBox.Show(StringTable.BYL(), StringTable.BYl(), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// For a panel, the children are counted as RadioButtons, and each child is cast. For an
        /// unhandled control type the count is 0.
        /// </summary>
        private int CountChecked(object target)
        {
            if (target.GetType() == typeof(System.Windows.Forms.CheckedListBox))
            {
                return (target as System.Windows.Forms.CheckedListBox).CheckedItems.Count;
            }
            else if (target.GetType() == typeof(System.Windows.Forms.Panel))
            {
                System.Windows.Forms.Panel panel = target as System.Windows.Forms.Panel;
                int count = 0;
                for (int i = 0; i < panel.Controls.Count; i++)
                {
                    if (((System.Windows.Forms.RadioButton)panel.Controls[i]).Checked)
                    {
                        count++;
                    }
                }

                return count;
            }

            return 0;
        }

        /// <summary>
        /// OK is set to None when documents and special core or person entries disagree: none
        /// checked with a special one present, or some checked with none special. For example, zero
        /// documents and hasSpecial true gives None, and every other combination falls to OK.
        /// </summary>
        private void UpdateOkButtonState(object sender, EventArgs e)
        {
            bool hasSpecial = HasSpecialItemChecked(coreFieldsList) || HasSpecialItemChecked(personFieldsList);

            if (CountChecked(this.documentFieldsList) == 0 && hasSpecial || (CountChecked(this.documentFieldsList) > 0 && hasSpecial == false))
            {
                okButton.DialogResult = System.Windows.Forms.DialogResult.None;
            }
            else if (CountChecked(this.documentFieldsList) > 0 || (CountChecked(this.documentFieldsList) == 0 && hasSpecial == false))
                okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        /// <summary>
        /// The name panel is enabled only while some extra field is checked. Clearing the last
        /// extra field unchecks every name radio button. When exactly one extra field is checked
        /// and no name is chosen yet, the first name button is checked so a name choice always goes
        /// with an extra field.
        /// </summary>
        private void ExtraFieldsList_SelectedIndexChanged(object sender, EventArgs e)
        {
            CheckedListBox list = (CheckedListBox)sender;
            if (list.SelectedIndex >= 0)
            {
                bool isChecked = list.GetItemChecked(list.SelectedIndex);
                nameFieldsPanel.Enabled = list.CheckedItems.Count > 0;

                if (isChecked == false && extraFieldsList.CheckedItems.Count == 0)
                {
                    for (int i = 0; i < nameFieldsPanel.Controls.Count; i++)
                    {
                        SetItemChecked(nameFieldsPanel, i, false);
                    }
                    return;
                }
                if (extraFieldsList.CheckedItems.Count == 1)
                {
                    int checkedCount = 0;
                    for (int i = 0; i < nameFieldsPanel.Controls.Count; i++)
                    {
                        if ((nameFieldsPanel.Controls[i] as System.Windows.Forms.RadioButton).Checked)
                        {
                            checkedCount++;
                            break;
                        }
                    }

                    if (checkedCount == 0)
                        SetItemChecked(nameFieldsPanel, 0, true);
                }
            }
        }

        /// <summary>
        /// Non-empty text must match PairListEditor.KeyPattern, and any repeated part then forces
        /// the warning colour and disables OK, even if the pattern matched. Parts are compared
        /// exactly without trimming, so "a,a" counts as repeated but "a, a" does not. Empty text
        /// always re-enables OK.
        /// </summary>
        private void CustomFieldsTextBox_TextChanged(object sender, EventArgs e)
        {
            string text = customFieldsTextBox.Text;
            if (String.IsNullOrEmpty(text) == false)
            {
                if (Regex.IsMatch(text, PairListEditor.KeyPattern))
                {
                    customFieldsTextBox.BackColor = System.Drawing.Color.White;
                    okButton.Enabled = true;
                }
                else
                {
                    customFieldsTextBox.BackColor = System.Drawing.Color.Wheat;
                    okButton.Enabled = false;
                }

                // RemoveEmptyEntries drops the empty parts left by doubled or trailing commas
                // before the pairwise comparison.
                String[] parts = text.Split(new Char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < parts.Length; i++)
                {
                    for (int j = 0; j < parts.Length; j++)
                    {
                        if (parts[i] == parts[j] && i != j)
                        {
                            customFieldsTextBox.BackColor = System.Drawing.Color.Wheat;
                            okButton.Enabled = false;
                        }
                    }
                }
            }
            else
            {
                customFieldsTextBox.BackColor = System.Drawing.Color.White;
                okButton.Enabled = true;
            }
        }

        #endregion
    }
}
