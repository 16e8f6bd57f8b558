/*
 * Edits an enum filter value with a combo box that lists the Description texts of an enum's
 * members. The constructor that takes a type fills the list. FilterItem builds an EnumFieldFilter
 * whose compared value is the selected list position, and assigning FilterItem moves the selection
 * back to a stored value. Selection changes raise FilterChanged, and the validation members accept
 * any input.
 */
using System;
using System.Collections.Generic;
using GARTARO.Filters.Core;
using System.Windows.Forms;
using System.Reflection;
using System.ComponentModel;
using System.Linq;

using OBVEVO.Common.CS;
using OBVEVO.Filters.Core.Filters;

namespace OBVEVO.Filters.Core.Controls
{
    public partial class EditEnumValue : System.Windows.Forms.UserControl, IFieldValueEditor, IValidateable
    {
        #region Наследуемые сущности

        FilterItemSpec _FilterItemSpec;
        public IFilterItem FilterItem
        {
            get
            {
                // The value is the combo index, not the enum's numeric value, and it is -1 when
                // nothing is selected.
                return new EnumFieldFilter((EFISpec)this._FilterItemSpec, true)
                {
                    CompareNumberVariant = CompareNumberVariants.Equal,
                    ValueToCompareWith = cmbItems.SelectedIndex
                };
            }

            set
            {
                // A null value is replaced by a default filter built from FilterItemSpec, so the
                // spec must be set first. A value that is not an EnumFieldFilter makes the cast
                // throw.
                var realValue = value != null ? (EnumFieldFilter)value : new EnumFieldFilter((EFISpec)this._FilterItemSpec, true);
                // The parameterless constructor leaves the list empty, so the selection is
                // restored only when items exist. Setting the index raises SelectedIndexChanged
                // and therefore FilterChanged.
                if (realValue != null && cmbItems.Items.Count > 0 && realValue is EnumFieldFilter enumFilterItem)
                    cmbItems.SelectedIndex = enumFilterItem.ValueToCompareWith;
            }
        }


        public FilterItemSpec FilterItemSpec
        {
            get { return this._FilterItemSpec; }
            set { this._FilterItemSpec = value; }
        }

        public int ControlHeight { get { return 70; } }

        public void InitializeValidation(EventHandler handler)
        { }
        public void ValidateControls(ValidationContext context)
        {
            return;
        }

        #endregion

        #region Данные для хранения

        private IReadOnlyCollection<string> _enumDescriptionProperties;

        #endregion

        #region События

        public event OnModify FilterChanged;

        #endregion

        #region Конструкторы

        public EditEnumValue()
        {
            InitializeComponent();
        }
        public EditEnumValue(Type enumType)
        {
            _enumDescriptionProperties = GetEnumDescriptionProperties(enumType);
            // The exception is thrown before InitializeComponent, so no combo box is created for
            // an enum without any Description.
            if (_enumDescriptionProperties.Count == 0)
                throw new ArgumentNullException("Поля типа перечисления должны содержать аттрибут Description!");
            InitializeComponent();

            foreach (var property in _enumDescriptionProperties)
            {
                cmbItems.Items.Add(property);
            }

            cmbItems.TabStop = false;
        }


        /// <summary>
        /// Members without a non-empty Description are skipped, so list positions can differ from
        /// enum values. For example, if A = 0 has no description and B = 1 is described as "Bee",
        /// "Bee" sits at index 0.
        /// </summary>
        List<string> GetEnumDescriptionProperties(Type enumType)
        {
            var descriptions = new List<string>();
            var enumValues = Enum.GetValues(enumType).Cast<Enum>();
            foreach (var enumItem in enumValues)
            {
                FieldInfo fieldInfo = enumItem.GetType().GetField(enumItem.ToString());
                DescriptionAttribute description = fieldInfo?.GetCustomAttribute<DescriptionAttribute>();
                if (!String.IsNullOrEmpty(description?.Description))
                {
                    descriptions.Add(description.Description);
                } 
            }

            return descriptions;
        }

        #endregion

        #region Обработчики событий

        private void cmbItems_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.FilterChanged != null)
                this.FilterChanged(true);
        }
        #endregion
    }
}
