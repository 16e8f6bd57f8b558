/*
 * Describes one source column: its name, whether it is mandatory, and the ordered list of cell
 * parsers applied to it. For XML storage the parser list is flattened into a string of
 * one-character parser ids (ParsersAsString), while the names of custom-field parsers are stored
 * separately as a comma-joined list (CustomFieldNames). On load, CustomFieldNames must be assigned
 * before ParsersAsString, so that the id string is rebuilt into parsers that carry their saved
 * names. Turning an id back into a parser is left to FindParserById, which subclasses override.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;


namespace GALRIRIX.Economic.Import
{
    [Serializable]
    public class ColumnFormatBase
    {
        public string Name = "";
        [System.Xml.Serialization.XmlIgnore]
        public ArrayList Parsers = new ArrayList(); //ICellParser
        public bool IsMandatory = false;
        [System.Xml.Serialization.XmlIgnore]
        private string _custom_field_names = string.Empty;


        /// <summary>
        /// дружественные название парсеров
        /// </summary>
        public string CustomFieldNames
        {
            get
            {
                // Collects the names of the CustomFieldFormatBase parsers in parser order, so two
                // such parsers named Price and Qty give "Price,Qty".
                IList<string> FriendlyNames = new List<string>();
                foreach (ICellParser parser in Parsers)
                {
                    if (typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType()))
                    {
                        FriendlyNames.Add(parser.Name);
                    }
                }

                string[] fns = new string[FriendlyNames.Count];

                for (int i = 0; i < FriendlyNames.Count; i++)
                {
                    fns[i] = FriendlyNames[i];
                }

                return string.Join(",", fns);
            }

            set
            {
                // Only keeps the trimmed text for the next ParsersAsString assignment, and blank
                // text leaves the previous value in place; the getter builds its result from
                // Parsers and never reads this value back.
                string string_value = value.Trim();

                if (!string.IsNullOrEmpty(string_value))
                {
                    _custom_field_names = string_value;
                }
            }
        }

        public ColumnFormatBase()
        {
        }

        public ColumnFormatBase(string name, ArrayList parsers, bool mandatory)
        {
            Name = name;
            Parsers = parsers;
            IsMandatory = mandatory;
        }


        /// <summary>
        /// Разделшённый запятой отображаемый список парсеров для отображеняи names  парсеров в checkGroupBox
        /// Используется только при работе с гуй - для отображенпия. 
        /// </summary>
        /// <returns></returns>
        public virtual string BuildLineParserNames()
        {
            // Puts each parser name on its own line, with a comma and CRLF between names and
            // nothing before the first name.
            StringBuilder sb = new StringBuilder();
            foreach (ICellParser parser in this.Parsers)
            {
                if (sb.Length != 0)
                    sb.Append(",\r\n");

                sb.Append(parser.Name);
            }
            return sb.ToString();
        }


        [System.Xml.Serialization.XmlElement(ElementName = "Parsers")]
        public string ParsersAsString
        {
            get
            {
                // Writes one Id character per parser, so three parsers with ids A, G and G
                // serialize as "AGG".
                StringBuilder sb = new StringBuilder();
                foreach (ICellParser p in this.Parsers)
                {
                    sb.Append(p.Id);
                }
                return sb.ToString();
            }
            set
            {
                // КОСТИЛЬ - восстановление имён парсеров пользовательских колонок
                Stack<string> custom_fields_names = null;
                if (!string.IsNullOrEmpty(_custom_field_names))
                {
                    custom_fields_names = new Stack<string>();
                    string[] referenced_names = _custom_field_names.Split(',');

                    // Reversing before pushing leaves the first saved name on top of the stack, so
                    // names come out in their original order: "x,y" is pushed as y then x, and in
                    // "AGG" the first custom parser gets x and the second gets y.
                    Array.Reverse(referenced_names);
                    foreach (string s in referenced_names)
                    {
                        custom_fields_names.Push(s);
                    }
                }

                // заполнение элементов колонок
                this.Parsers.Clear();
                for (int i = 0; i < value.Length; i++)
                {
                    char id = value[i];

                    // Characters for which FindParserById returns null are dropped, and with the
                    // base implementation that is every character.
                    ICellParser parser = FindParserById(id);
                    if (parser != null)
                    {
                        if (
                            typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType())
                            && (custom_fields_names != null)
                           )
                        {
                            // Only custom-field parsers take a saved name, and only when saved
                            // names were set; every other parser is added as returned.
                            parser.Name = custom_fields_names.Pop();
                            Parsers.Add(parser);
                        }
                        else
                        {
                            Parsers.Add(parser); // - переход к default
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Предназначен для восстановления id парсера
        /// </summary>
        public virtual ICellParser FindParserById(char id)
        {
            // The base lookup knows no parsers, so a subclass must override it for ParsersAsString
            // to rebuild anything.
            return null;
        }
    }
}
