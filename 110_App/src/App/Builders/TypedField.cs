/*
 * Wraps one cell. TypedField puts its first constructor argument into the type attribute and, when
 * applied, adds a DataField child that stores the second argument in its data attribute. Neither
 * ApplyValue looks at its target, so both work for any target.
 */
using System.Runtime.CompilerServices;
using App.Elements;
using App.Grid;
using App.Adapters;
using App.Appointments;
using App.Resources;

namespace App.Builders
{
    internal class TypedField : ContainerElement
    {
        protected string Text;
        protected string Value;
        [Element("type", "General")]
        internal XmlFieldElement TypeAttribute;
        public TypedField(string text, string value)
            : base(StringTable.vy(), ToggleState.Off, StringTable.ao()) {
            Text = text;
            Value = value;
        }

        protected override void ApplyValue(object target) {
            // Each call merges a new DataField, so the value lives in the child element rather
            // than on this one.
            TypeAttribute.SetData(Text);
            Merge(new DataField(Value));
        }
    }
    internal class DataField : ContainerElement
    {
        protected string Data;
        [Element("data", "")]
        internal XmlFieldElement DataAttribute;
        public DataField(string data) : base(StringTable.bMh(), ToggleState.Off, StringTable.ao()) {
            Data = data;
        }
        protected override void ApplyValue(object target) {
            DataAttribute.SetData(Data);
        }
    }
}
