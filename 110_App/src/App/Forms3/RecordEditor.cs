/*
 * A WinForms input control that edits an object implementing IRecordFields. OnUnbind calls
 * PopulateFields to copy the object's values into the text boxes, check boxes and combos, and
 * OnBind calls ReadFields to write them back. On Load the category combo is filled, and a change
 * of category refills the subcategory combo from GetSubcategories. InitEvents runs after every
 * Enabled change and at the end of PopulateFields; it builds a fresh FormValidator, hooks
 * ValidateFields to the TextChanged event of ten boxes and validates once at once. The three
 * virtual methods let a subclass supply other categories, subcategories and new items.
 */
using System;
using System.Windows.Forms;

using App.Grid;

using App.Import2;

using App.Adapters2;
using App.Commit;
using App.Resources;
using System.Linq;

namespace App.Forms3
{
    public partial class RecordEditor : InputControl
    {
        /// <summary>
        /// Конструктор без параметров.
        /// </summary>
        public RecordEditor()
        {
            InitializeComponent();
            // Subscribing in the constructor means the handlers are in place before the control is
            // first shown or enabled.
            this.Load += new System.EventHandler(this.RecordEditor_Load);
            this.EnabledChanged += new System.EventHandler(this.RecordEditor_EnabledChanged);
        }

        /// <summary>
        /// Each call creates a new validator and attaches the TextChanged handlers again.
        /// </summary>
        private void RecordEditor_EnabledChanged(object sender, System.EventArgs e)
        {
            InitEvents();
        }

        private void RecordEditor_Load(object sender, System.EventArgs e)
        {
            cProcedureType.Items.AddRange(GetCategories());
            cProcedureType.SelectedValueChanged += new System.EventHandler(cProcedureType_SelectedValueChanged);
            DetailsLink.Click += new System.EventHandler(DetailsLink_Click);

            // With no stored sign the first category is chosen; otherwise the loop keeps going
            // after a hit, so the last item whose primary text ends with the sign is the one
            // selected.
            if (_currencySign == string.Empty)
                setDefaults();
            else
                for (int i = 0; i < cProcedureType.Items.Count; i++)
                    if (((SettingsStore)cProcedureType.Items[i]).ReadPrimaryText().EndsWith(_currencySign))
                        cProcedureType.SelectedIndex = i;
        }

        private void DetailsLink_Click(object sender, System.EventArgs e)
        {
            // CreateNewItem is virtual; if an override returns null, both the text and the Tag are
            // cleared so ReadFields stores no payload.
            SettingsStore item = CreateNewItem();
            if (item == null)
            {
                SelectedItemBox.Clear();
                SelectedItemBox.Tag = null;
                return;
            }
            SelectedItemBox.Text = item.ReadPrimaryText();
            SelectedItemBox.Tag = item;
        }

        private void cProcedureType_SelectedValueChanged(object sender, System.EventArgs e)
        {
            // Clearing first stops subcategories of the previous category from staying in the
            // list; the current subcategory selection is dropped with them.
            cProcedureIntTypes.Items.Clear();
            cProcedureIntTypes.Items.AddRange(GetSubcategories(cProcedureType.SelectedItem));
        }

        /// <summary>
        /// A record is copied into the controls here, and only when it implements IRecordFields;
        /// any other object leaves the form unchanged.
        /// </summary>
        public override void OnUnbind(ITypeProvider curObj)
        {
            if (curObj is IRecordFields)
                PopulateFields(curObj as IRecordFields);
        }
        /// <summary>
        /// The controls are written back into the record here, again only for IRecordFields
        /// objects.
        /// </summary>
        public override void OnBind(ITypeProvider curObj)
        {
            if (curObj is IRecordFields)
                ReadFields(curObj as IRecordFields);
        }

        protected void PopulateFields(IRecordFields curObj)
        {
            CodeBox.Text = ToText(curObj.GetCount());
            TitleBox.Text = ToText(curObj.GetNotes());
            DetailBox.Text = ToText(curObj.GetDescription());
            RemarkBox.Text = ToText(curObj.GetRank());
            SummaryBox.Text = ToText(curObj.GetWeight());
            cCurrency.Text = ToText(curObj.GetCaption());
            CountBox.Text = ToText(curObj.GetWidth());
            PriceBox.Text = ToText(curObj.GetHeight());
            TotalBox.Text = ToText(curObj.GetDepth());
            // Both date fields go through FormatNullableDate rather than ToText.
            QuantityBox.Text = FormatNullableDate(curObj.GetCreatedOn());
            ReferenceBox.Text = ToText(curObj.GetLabel());
            rUstupka.Checked = curObj.GetIsLocked();
            rDogovorSubject.Checked = curObj.GetIsHidden();
            rPledge.Checked = curObj.GetIsDefault();
            RateBox.Text = ToText(curObj.GetRatio());
            UnitBox.Text = ToText(curObj.GetCode());
            LimitBox.Text = FormatNullableDate(curObj.GetModifiedOn());
            NotesBox.Text = ToText(((INameHolder)curObj).Name3());
            // An empty name keeps the sign from an earlier record, so the category match below
            // reuses it.
            if (((INamedItem)curObj).Name() != string.Empty)
                _currencySign = ((INamedItem)curObj).Name();
            for (int i = 0; i < cProcedureType.Items.Count; i++)
                if (_currencySign != string.Empty && ((SettingsStore)cProcedureType.Items[i]).ReadPrimaryText().EndsWith(_currencySign))
                {
                    // Setting SelectedIndex raises SelectedValueChanged, which refills the
                    // subcategory combo; this has to happen before the Contains check below can
                    // find the stored tag.
                    cProcedureType.SelectedIndex = i;
                    // The matched category is also written straight into the record while it is
                    // being displayed.
                    curObj.SetNotes(cProcedureType.SelectedItem);
                }

            // The stored tag is selected only when it is in the current subcategory list;
            // otherwise the combo keeps no selection.
            if (curObj.GetTag() != null && cProcedureIntTypes.Items.Contains(curObj.GetTag()))
                cProcedureIntTypes.SelectedItem = curObj.GetTag();

            // A payload that is null or not a SettingsStore clears the box and its Tag.
            if (!(curObj.GetPayload() is SettingsStore))
            {
                SelectedItemBox.Clear();
                SelectedItemBox.Tag = null;
            }
            else
            {
                SelectedItemBox.Text = (curObj.GetPayload() as SettingsStore).ReadPrimaryText();
                SelectedItemBox.Tag = curObj.GetPayload();
            }

            // Validation is rebuilt after the values are loaded, so the new values are checked
            // immediately.
            InitEvents();
        }
        protected void ReadFields(IRecordFields curObj)
        {
            ((IAddressWriter)curObj).SetCount(GetIgnoredNames(CodeBox.Text));
            curObj.SetNotes(TitleBox.Text);
            curObj.SetDescription(DetailBox.Text);
            curObj.SetRank(SelectNodes(RemarkBox.Text));
            curObj.SetRank(LoadRecord(SummaryBox.Text));
            curObj.SetCaption(cCurrency.Text);
            curObj.SetWidth(MigrateSection(CountBox.Text));
            curObj.SetHeight(MigrateSection(PriceBox.Text));
            curObj.SetDepth(MigrateSection(TotalBox.Text));
            // Both dates are parsed with TryParseDate.
            curObj.SetCreatedOn(TryParseDate(QuantityBox.Text));
            curObj.SetLabel(ReferenceBox.Text);
            curObj.SetIsLocked(rUstupka.Checked);
            curObj.SetIsHidden(rDogovorSubject.Checked);
            curObj.SetIsDefault(rPledge.Checked);
            curObj.SetRatio(MigrateSection(RateBox.Text));
            curObj.SetCode(UnitBox.Text);
            curObj.SetModifiedOn(TryParseDate(LimitBox.Text));
            curObj.SetNotes(cProcedureType.SelectedItem);
            curObj.SetTag(cProcedureIntTypes.SelectedItem);
            // The payload is whatever the Tag holds, set either by DetailsLink_Click or by
            // PopulateFields.
            curObj.SetPayload(SelectedItemBox.Tag);
            ((INameHolder)curObj).Name4(NotesBox.Text);
        }

        private void setDefaults()
        {
            // An empty category list leaves the selection at none.
            if (cProcedureType.Items.Count > 0)
                cProcedureType.SelectedIndex = 0;
        }

        /// <summary>
        /// The default categories are two strings; subclasses can override this.
        /// </summary>
        protected virtual object[] GetCategories() { return new Object[] { StringTable.dOe(), StringTable.dOF() }; }
        
        /// <summary>
        /// Matching is done on the ToString text of the selected item. The first default category
        /// gives two subcategories, the second gives one, and anything else gives an empty array.
        /// </summary>
        protected virtual object[] GetSubcategories(object curProcedureType)
        {
            if (curProcedureType.ToString() == StringTable.dOe())
                return new Object[] { StringTable.dOf(), StringTable.dOG() };
            if (curProcedureType.ToString() == StringTable.dOF())
                return new Object[] { StringTable.dOg()};

            return new Object[] { };
        }

        protected virtual SettingsStore CreateNewItem() { return new SettingsStore(StringTable.dOH()); }

        private void InitEvents()
        {
            Validator = new FormValidator();


            // The validator is activated before any handler can call ValidateFields.
            Validator.Activate();

            CodeBox.TextChanged += new System.EventHandler(ValidateFields);
            TitleBox.TextChanged += new System.EventHandler(ValidateFields);
            RemarkBox.TextChanged += new System.EventHandler(ValidateFields);
            QuantityBox.TextChanged += new System.EventHandler(ValidateFields);
            LimitBox.TextChanged += new System.EventHandler(ValidateFields);
            SummaryBox.TextChanged += new System.EventHandler(ValidateFields);
            CountBox.TextChanged += new System.EventHandler(ValidateFields);
            TotalBox.TextChanged += new System.EventHandler(ValidateFields);
            PriceBox.TextChanged += new System.EventHandler(ValidateFields);
            RateBox.TextChanged += new System.EventHandler(ValidateFields);

            // Called with null arguments, because ValidateFields does not use them.
            ValidateFields(null, null);
        }

        /// <summary>
        /// Проверка вводимых символов.
        /// </summary>
        public void ValidateFields(object sender, System.EventArgs e)
        {
            // Each box is reset with MarkValid before its checks, so a mark left by an earlier
            // pass does not stay after the text is corrected. The code box must hold an integer
            // and must not be empty.
            Validator.MarkValid(this.CodeBox);
            Validator.CheckInteger(this.CodeBox);
            Validator.RequireValue(this.CodeBox);

            Validator.MarkValid(this.TitleBox);
            Validator.RequireValue(this.TitleBox);

            Validator.MarkValid(this.RemarkBox);
            Validator.CheckPattern(this.RemarkBox, StringTable.CachedString1047(), StringTable.dOh());

            Validator.MarkValid(this.QuantityBox);
            // The two date boxes are checked only for a date within range; an empty box is not
            // required here.
            Validator.CheckDateNotOutOfRange(this.QuantityBox);

            Validator.MarkValid(this.LimitBox);
            Validator.CheckDateNotOutOfRange(this.LimitBox);

            Validator.MarkValid(this.SummaryBox);
            // The five numeric boxes must hold a money value from 0 up to double.MaxValue, so
            // negative amounts are flagged. The detail, unit, reference and notes boxes are not
            // validated.
            Validator.CheckMoneyRange(this.SummaryBox, 0d, double.MaxValue);

            Validator.MarkValid(this.CountBox);
            Validator.CheckMoneyRange(this.CountBox, 0d, double.MaxValue);

            Validator.MarkValid(this.TotalBox);
            Validator.CheckMoneyRange(this.TotalBox, 0d, double.MaxValue);

            Validator.MarkValid(this.PriceBox);
            Validator.CheckMoneyRange(this.PriceBox, 0d, double.MaxValue);

            Validator.MarkValid(this.RateBox);
            Validator.CheckMoneyRange(this.RateBox, 0d, double.MaxValue);
        }

    }
}
