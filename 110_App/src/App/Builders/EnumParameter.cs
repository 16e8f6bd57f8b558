/*
 * Describes a report column whose values come from an enum type. It checks the type once, then
 * hands out an EnumComboBox to edit the value and EnumValue clauses that hold a chosen position,
 * with this column as their shared owner.
 */
namespace App.Builders
{
    #region

    using System;
    using System.Runtime.Serialization;
    using global::App.Controls2;
    using global::App.Core2;
    using global::App.Criteria;
    using global::App.Resources;
    using global::App.Storage;
    using global::Reporting;

    #endregion

    [Serializable]
    public class EnumParameter : ColumnBase
    {
        private Type enumType;

        public EnumParameter(SchemaTree tree, ColumnKind kind, string name, Type type) : base(tree, kind, name)
        {
            // Only enum types are accepted, since the combo box later reads the enum's values and
            // their descriptions.
            if (!type.IsEnum)
            {
                throw new ArgumentException(StringTable.NotEnumTypeError());
            }

            this.enumType = type;
        }

        public override IStatement CreateBuilder(object context)
        {
            return new global::App.Reporting.EnumComboBox(this.enumType);
        }

        public override IReportBundle CreateClause()
        {
            // The default clause is enabled, keeps index 0 and leaves the operator at its default.
            return new EnumValue(this, true);
        }

        public EnumValue CreateEntry(int index, bool enabled)
        {
            EnumValue entry = new EnumValue(this, enabled);
            entry.SetIndex(index);
            entry.SetSentinel(CompareOperator.Equal);
            return entry;
        }

        protected EnumParameter(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
