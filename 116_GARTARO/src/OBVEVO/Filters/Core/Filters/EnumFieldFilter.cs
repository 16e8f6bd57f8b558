/*
 * Filters one field by comparing it with a stored integer using a CompareNumberVariants
 * comparison, with the field described by an EFISpec. It renders a readable description, adds a
 * SQL WHERE fragment and supplies the matching parameter. Both the fragment and the parameter are
 * named ParamName followed by the condition's number. Cloning and serialization carry the spec,
 * the comparison variant and the value.
 */
using GARTARO.Filters.Core;
using OBVEVO.Common.CS.DataMap;
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Text;

namespace OBVEVO.Filters.Core.Filters
{
    [Serializable]
    public class EnumFieldFilter : FieldFilter
    {

        protected EFISpec FieldSpec;
        protected int _ValueToCompareWith;
        protected CompareNumberVariants _CompareNumberVariant;

        public int ValueToCompareWith
        {
            get { return this._ValueToCompareWith; }
            set { this._ValueToCompareWith = value; }
        }


        public CompareNumberVariants CompareNumberVariant
        {
            get { return this._CompareNumberVariant; }
            set { this._CompareNumberVariant = value; }
        }
        public string FiltrationFieldName
        {
            // Reads the field name from the spec, so a filter built with a null spec throws here.
            get { return this.FieldSpec.FieldName; }
        }


        public override FilterItemSpec Specification
        {
            get { return this.FieldSpec; }
        }

        public EnumFieldFilter(EFISpec spec, bool isFilled)
        {
            this.FieldSpec = spec;
            this.IsFilled = isFilled;
        }

        public override object Clone()
        {
            // The copy compares with the same variant as this instance.
            return new EnumFieldFilter(this.FieldSpec, this.IsFilled) { CompareNumberVariant = this.CompareNumberVariant, ValueToCompareWith = this.ValueToCompareWith };
        }

        public override void PrepareDescription(StringBuilder text)
        {
            text.AppendFormat(CompareVariant.GetDescription(CompareNumberVariant), ValueToCompareWith);
        }

        public override void PrepareParameters(int number,
              ArrayList parameters)
        {
            parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString(), ValueToCompareWith));
        }

        /// <summary>
        /// Stores the same name and value as a key/value pair, and Hashtable.Add throws if that
        /// numbered name is already present.
        /// </summary>
        public override void PrepareParameters(int number,
              Hashtable parameters)
        {
            parameters.Add(FieldSpec.ParamName + number.ToString(), ValueToCompareWith);
        }

        public override void PrepareWhereCondition(int number, StringBuilder text,
            ITableD table, int table_number)
        {
            // The variant picks a format template, which is filled with the qualified column name
            // and the parameter name; the column name is "T1.State" if GetTableName returns "T1".
            string compare = CompareVariant.GetWhereCondition(CompareNumberVariant);


            text.AppendFormat(compare,
                FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName, FieldSpec.ParamName + number.ToString());
        }

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("FieldSpec", FieldSpec);
            info.AddValue("_CompareStringVariant", this._CompareNumberVariant);
            info.AddValue("_ValueToCompareWith", _ValueToCompareWith);
        }

        /// <summary>
        /// Keys read here must match those written in GetObjectData. The comparison is
        /// restored from its stored value.
        /// </summary>
        protected EnumFieldFilter(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this.FieldSpec = (EFISpec)info.GetValue("FieldSpec", typeof(EFISpec));
            this._CompareNumberVariant = (CompareNumberVariants)info.GetValue("_CompareStringVariant", typeof(CompareNumberVariants));
            this._ValueToCompareWith = info.GetInt16("_ValueToCompareWith");
        }

        #endregion
    }
}
