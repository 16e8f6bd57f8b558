/*
 * Holds one criterion on an enum column: the owning EnumParameter, a chosen position and a
 * comparison operator. The same values feed SQL text, named SqlParameters or a hashtable. The
 * parameter name, built from the owner's full name plus a number, ties the text from RenderSection
 * to the values from LoadRows or LoadMap. Serialization writes and reads the three fields under
 * matching keys.
 */
namespace App.Criteria
{
    #region

    using System;
    using System.Collections;
    using System.Data;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.Text;
    using global::App.Builders;
    using global::App.Core2;
    using global::App.Resources;
    using global::App.Storage;
    using global::Reporting;

    #endregion

    [Serializable]
    public class EnumValue : ExpressionBase
    {
        protected EnumParameter owner;

        /// <summary>
        /// Position of the chosen item among the described enum values shown by EnumComboBox, read
        /// back through IsEnabled().
        /// </summary>
        protected int index;

        protected CompareOperator sentinel;

        [SpecialName]
        public int IsEnabled()
        {
            return this.index;
        }

        [SpecialName]
        public void SetIndex(int value)
        {
            this.index = value;
        }

        [SpecialName]
        public CompareOperator StateText()
        {
            return this.sentinel;
        }

        [SpecialName]
        public void SetSentinel(CompareOperator value)
        {
            this.sentinel = value;
        }

        [SpecialName]
        public string GetName()
        {
            return this.owner.ShortName();
        }

        [SpecialName]
        public override QueryNode GetSection()
        {
            return this.owner;
        }

        public EnumValue(EnumParameter parameter, bool enabled)
        {
            this.owner = parameter;
            this.SetEnabled(enabled);
        }

        /// <summary>
        /// The copy uses the same operator as this instance.
        /// </summary>
        public override object Clone()
        {
            // base.IsEnabled() is the base class's enabled flag, while this.IsEnabled() below
            // returns the stored index, so the two calls read different values.
            EnumValue copy = new EnumValue(this.owner, base.IsEnabled());
            copy.SetSentinel(this.StateText());
            copy.SetIndex(this.IsEnabled());
            return copy;
        }

        public override void Render(StringBuilder builder)
        {
            builder.AppendFormat(SqlFormatter.ValueFormat(this.StateText()), this.IsEnabled());
        }

        public override void LoadRows(int number, ArrayList rows)
        {
            // The parameter name is the owner's full name with the number appended, so number 2
            // gives FullName() followed by "2". RenderSection must be called with the same number
            // so that its placeholder matches.
            rows.Add(new System.Data.SqlClient.SqlParameter(this.owner.FullName() + number.ToString(), this.IsEnabled()));
        }

        public override void LoadMap(int number, Hashtable map)
        {
            // Hashtable.Add throws if the same name and number were already added to the map.
            map.Add(this.owner.FullName() + number.ToString(), this.IsEnabled());
        }

        public override void RenderSection(int number, StringBuilder builder, ColumnRef column, int depth)
        {
            string format = SqlFormatter.ParameterFormat(this.StateText());
            StringBuilder target = builder;
            string pattern = format;
            // The first argument is the qualified column, IndexedName(depth) joined to ShortName()
            // by the column separator. The second is the same parameter name that LoadRows and
            // LoadMap use.
            object[] arguments = new string[]
                              {this.owner.IndexedName(depth) + StringTable.ColumnSeparator() + this.owner.ShortName(), this.owner.FullName() + number.ToString()};
            target.AppendFormat(pattern, arguments);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(StringTable.ParameterKey(), this.owner);
            info.AddValue(StringTable.OperatorKey(), this.sentinel);
            info.AddValue(StringTable.IndexKey(), this.index);
        }

        protected EnumValue(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // On load the stored operator is read back.
            this.owner = (EnumParameter) info.GetValue(StringTable.ParameterKey(), typeof(EnumParameter));
            this.sentinel = (CompareOperator) info.GetValue(StringTable.OperatorKey(), typeof(CompareOperator));
            this.index = info.GetInt16(StringTable.IndexKey());
        }
    }
}
