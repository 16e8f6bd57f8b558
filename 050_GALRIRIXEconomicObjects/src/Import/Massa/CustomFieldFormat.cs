/*
 * Custom-field parser for the Massa import. ParseToItem adds a field named after the column with
 * the trimmed cell text, skips items without custom fields, and leaves an existing field of that
 * name untouched.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class CustomFieldFormat : CustomFieldFormatBase
    {
        public CustomFieldFormat() { }

        public CustomFieldFormat(string name)
            : base(name)
        {
            _name = name;
        }

        public override void ParseToItem(string txt, IEconomicItem em)
        {
            ICustomFields t = em as ICustomFields;
            if (t != null)
            {
                foreach (ICustomField s in t.CustomFields)
                {
                    if (s.Name == _name)
                    {
                        return;
                    }
                }
                t.CustomFields.Add(new CustomField(_name, txt.Trim()));
            }
        }
    }
   
}
