/*
 * Lets the user pick one value of an enum by its Description text and turns the pick into an
 * EnumValue. The constructor fills the list from the enum's DescriptionAttribute texts. SetDetails
 * must give it the owning EnumParameter before GetEntry or a null SetEntry is used. Selection
 * changes are reported through a handler list that is updated without locks.
 */
namespace App.Reporting
{
    #region

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using global::App.Builders;
    using global::App.Criteria;
    using global::App.Grid;
    using global::App.Resources;
    using global::App.Storage;
    using global::Reporting;

    #endregion

    public class EnumComboBox : UserControl, IStatement, IConfigurable
    {
        private QueryNode details;

        private IReadOnlyCollection<string> descriptions;

        private FlagChangedHandler changeHandler;

        private IContainer components;

        private ComboBox comboBox;

        /// <summary>
        /// Leaves the list empty, so SetEntry then selects nothing.
        /// </summary>
        public EnumComboBox()
        {
            this.InitializeComponent();
        }

        public EnumComboBox(Type enumType)
        {
            this.descriptions = this.GetDescriptions(enumType);
            // An enum with no described values would leave nothing to choose, so construction
            // stops here.
            if (this.descriptions.Count == 0)
            {
                throw new ArgumentNullException(StringTable.EmptyEnumError());
            }

            this.InitializeComponent();
            foreach (string description in this.descriptions)
            {
                this.comboBox.Items.Add(description);
            }

            this.comboBox.TabStop = false;
        }

        private List<string> GetDescriptions(Type enumType)
        {
            // Items follow Enum.GetValues order, and values without a non-empty description are
            // skipped. The combo index is therefore a position in this list, not the enum's
            // numeric value: with A=0 and C=2 described and B=1 not, C sits at index 1.
            List<string> result = new List<string>();
            foreach (Enum value in Enum.GetValues(enumType).Cast<Enum>())
            {
                // A value whose ToString() names no field, such as a combination of flags, yields
                // a null field and is skipped.
                FieldInfo field = value.GetType().GetField(value.ToString());
                DescriptionAttribute attribute = (field != null
                                               ? field.GetCustomAttribute<DescriptionAttribute>()
                                               : null);
                DescriptionAttribute description = attribute;
                if (description != null && !string.IsNullOrEmpty(description.Description))
                {
                    result.Add(description.Description);
                }
            }

            return result;
        }

        [SpecialName]
        public void SetChangeHandler(FlagChangedHandler handler)
        {
            FlagChangedHandler current = this.changeHandler;
            FlagChangedHandler previous;
            // Read, combine and swap in a loop: if another thread replaced the delegate after the
            // read, CompareExchange returns that newer one and the combine is retried on it.
            do
            {
                previous = current;
                FlagChangedHandler combined = (FlagChangedHandler) Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.changeHandler, combined, previous);
            } while (current != previous);
        }

        [SpecialName]
        public void RemoveChangeHandler(FlagChangedHandler handler)
        {
            FlagChangedHandler current = this.changeHandler;
            FlagChangedHandler previous;
            do
            {
                previous = current;
                FlagChangedHandler remaining = (FlagChangedHandler) Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref this.changeHandler, remaining, previous);
            } while (current != previous);
        }

        private void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.changeHandler != null)
            {
                this.changeHandler(true);
            }
        }

        [SpecialName]
        public IReportBundle GetEntry()
        {
            EnumValue entry = new EnumValue((EnumParameter) this.details, true);
            entry.SetSentinel(CompareOperator.Equal);
            // SelectedIndex is -1 when nothing is selected, and that value is stored as the index.
            entry.SetIndex(this.comboBox.SelectedIndex);
            return entry;
        }

        [SpecialName]
        public void SetEntry(IReportBundle entry)
        {
            // A null entry becomes a new EnumValue with index 0, which selects the first item. An
            // index outside the item range makes the SelectedIndex setter throw.
            EnumValue value = entry != null ? (EnumValue) entry : new EnumValue((EnumParameter) this.details, true);
            if (value != null && this.comboBox.Items.Count > 0)
            {
                this.comboBox.SelectedIndex = value.IsEnabled();
            }
        }

        [SpecialName]
        public QueryNode GetDetails()
        {
            return this.details;
        }

        [SpecialName]
        public void SetDetails(QueryNode node)
        {
            this.details = node;
        }

        [SpecialName]
        public int GetCount()
        {
            // ParameterEditor uses this value as the editor's height and as the height it reports
            // back.
            return 70;
        }

        public void RegisterHandler(EventHandler handler)
        {
        }

        public void BindValidator(FormValidator validator)
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.comboBox = new ComboBox();
            this.SuspendLayout();
            this.comboBox.FormattingEnabled = true;
            this.comboBox.Location = new Point(15, 10);
            this.comboBox.Name = StringTable.EnumComboName();
            this.comboBox.Size = new Size(314, 21);
            this.comboBox.TabIndex = 0;
            this.comboBox.SelectedIndexChanged += this.OnSelectedIndexChanged;
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.comboBox);
            this.Name = StringTable.EnumControlName();
            this.Size = new Size(345, 40);
            this.ResumeLayout(false);
        }
    }
}
