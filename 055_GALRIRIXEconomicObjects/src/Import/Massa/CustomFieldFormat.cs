/*
 * Handles user-defined columns for Massa items. For an item that implements ICustomFields, it adds
 * a CustomField named after the column and holding the trimmed cell text. Items without custom
 * fields are left untouched.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class CustomFieldFormat:CustomFieldFormatBase
    {
        public CustomFieldFormat() { }
        public CustomFieldFormat(string name)
            : base(name) 
        {
            _name = name;
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            ICustomFields fields = em as ICustomFields;
            if (fields != null)
            {
                foreach (object field in fields.CustomFields)
                {
                    // The first value stored under a name is kept; a later cell with the same
                    // field name is ignored.
                    if (((ICustomField)field).Name == _name)
                    {
                        return;
                    }
                }
                fields.CustomFields.Add(new CustomField(_name, txt.Trim()));
            }
        }
    }
}
