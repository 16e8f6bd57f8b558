/*
 * Provides the parser base for user-defined fields, whose instances share one Id and Type and
 * differ only by Name, together with CustomField, a mutable name/value pair.
 */
using System;

namespace GALRIRIX.Economic.Import
{
    public class OutTypeBase
    {
        public const string CustomField = "CustomField";
    }

    /// <summary>
    /// Для пользовательских полей
    /// </summary> 
    public abstract class CustomFieldFormatBase : ICellParser
    {
        public abstract void ParseToItem(string txt, IEconomicItem em);

        /// <summary>
        /// Unlike CellParser, whose Name setter discards the value, this Name can be written, and
        /// ColumnFormatBase relies on that when it restores saved names.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set 
            {
                _name = value;
            }
        }

        public string Type
        {
            get { return OutTypeBase.CustomField; /*типизированная константа*/ }
        }

        /// <summary>
        /// Every custom-field parser reports 'G', so within a column's id string they can be told
        /// apart only by the order of the saved names.
        /// </summary>
        public char Id
        {
            get{ return 'G'; }
        }

        public string _name = "Пользовательское поле";

        public CustomFieldFormatBase()
        {
        }

        public CustomFieldFormatBase(string name)
        {
            _name = name;
        }
    }

    public class CustomField : ICustomField
    {
        private string _Name;
        private string _Value;

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        public CustomField(string Name, string Value)
        {
            this.Name = Name;
            this.Value = Value;
        }

        public CustomField(string Name)
            : this(Name, string.Empty)
        {
        }

        /// <summary>
        /// Chains to the two-argument constructor, which leaves both the name and the value empty.
        /// </summary>
        public CustomField()
            : this(string.Empty)
        {
        }
    }
}
