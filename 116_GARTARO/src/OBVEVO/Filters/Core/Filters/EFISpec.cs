/*
 * Describes a filterable field whose values come from an enum type, which the constructor checks.
 * It creates the matching editor and filter objects: an EditEnumValue that lists the enum's
 * descriptions, and EnumFieldFilter items that compare for equality.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Runtime.Serialization;

using GARTARO.Filters.Core;

using OBVEVO.Common.CS.DataMap;
using OBVEVO.Filters.Core.Controls;

namespace OBVEVO.Filters.Core.Filters
{
    [Serializable]
    public class EFISpec : FFilterItemSpec
    {
        private Type _enum_type;

        public EFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, Type enumType)
            : base(specs, map, _Title)
        {
            if (!enumType.IsEnum)
            {
                throw new ArgumentException("Тип должен быть перечислением!");
            }

            _enum_type = enumType;
        }

        public override IFieldValueEditor CreateEditor(object home)
        {
            // The home argument is not used; the editor is built from the stored enum type alone.
            return new EditEnumValue(this._enum_type);
        }

        public override IFilterItem CreateField()
        {
            return new EnumFieldFilter(this, true);
        }

        public EnumFieldFilter CreateField(int value, bool isFilled)
        {
            return new EnumFieldFilter(this, isFilled) { ValueToCompareWith = value, CompareNumberVariant = CompareNumberVariants.Equal };
        }

        #region ISerializable Members

        protected EFISpec(SerializationInfo info, StreamingContext context) : base(info, context) { }

        #endregion
    }
}
