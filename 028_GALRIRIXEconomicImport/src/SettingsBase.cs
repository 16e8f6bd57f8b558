/*
 * Holds the saved settings of an import run, namely the source (a file name, or an information
 * base with a login), line and page positions, CSV properties and column formats, and saves or
 * loads them as XML. Fields marked XmlIgnore, such as the password, the columns and the options,
 * are not written. Subclasses supply the possible source specifications, create columns and fix up
 * parsers.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.IO;

namespace GALRIRIX.Economic.Import
{
    [Serializable]
    public abstract class SettingsBase
    {
        public string file_name = "";
        
        // источник 1
        public GALRIRIX.Economic.Import.SourceType type; // updated in external code
        public string info_base = "";
        public string login_name = "";
        [XmlIgnore]
        public string login_pwd = "";

        // комонно к обоим источникам
        public int saved_line = 0;
        public int first_line = 0; // start line!!!
        public int start_page = 0;
        [XmlIgnore]
        public ArrayList columns = new ArrayList(); // ColumnFormatBase

        // источник 2
        public GALRIRIX.Economic.Import.CSVTools.CSVProperties CsvProperty = new GALRIRIX.Economic.Import.CSVTools.CSVProperties();
        [XmlIgnore]
        public OptionsBase options;

        [XmlIgnore]
        public TypeSpecification Specification
        {
            // Returns the first entry in Possibilities whose type matches the type field, or null;
            // with the base class's empty list, the result is always null.
            get
            {
                foreach (TypeSpecification spec in Possibilities)
                    if (spec.type == type)
                        return spec;
                return null;
            }
        }

        [XmlIgnore]
        public virtual ArrayList Possibilities
        {
            get
            {
                return new ArrayList();
            }
        }

        [XmlIgnore]
        public string TitleForRecentUsedList
        {
            get
            {
                // Dereferences Specification, so Possibilities must contain an entry that matches
                // type.
                return Specification.BuildTitleForRecentUsedList(this);
            }
        }

        public ColumnFormatBase FindColumnForParser(ICellParser parser)
        {
            foreach (ColumnFormatBase cf in columns)
            {
                // ArrayList.Contains compares with Equals, so unless a parser type overrides
                // Equals the same instance must be present; the first matching column is returned.
                if (cf.Parsers.Contains(parser)) return cf;
            }
            return null;
        }

        public virtual ColumnFormatBase CreateColumn()
        {
            return null;
        }

        public virtual void FixParsers()
        {
        }

        /// <summary>
        /// найти формат колонки
        /// </summary>
        /// <param name="name">название колонки</param>
        /// <returns></returns>
        public ColumnFormatBase FindColumnFormatByName(string name)
        {
            foreach (ColumnFormatBase cf in columns)
            {
                // This String.Compare overload is case-sensitive and culture-aware, and the first
                // column with an equal name is returned.
                if (String.Compare(cf.Name, name) == 0)
                    return cf;
            }
            return null;
        }

        protected void FixParserByParser(ICellParser parser_to, ICellParser parser_from)
        {
            ColumnFormatBase cf_to = this.FindColumnForParser(parser_to);
            ColumnFormatBase cf_from = this.FindColumnForParser(parser_from);

            // Adds parser_to to the column of parser_from only when parser_to is in no column yet
            // and parser_from is in one; in every other case nothing changes.
            if (cf_to == null && cf_from != null)
                cf_from.Parsers.Add(parser_to);
        }

        public virtual void Save(string filename)
        {
            // Serializes using the runtime type, so the file holds the subclass's fields;
            // StreamWriter overwrites any existing file.
            XmlSerializer s = new XmlSerializer(this.GetType());
            using (StreamWriter sw = new StreamWriter(filename))
            {
                s.Serialize(sw, this);
            }
        }

        public static SettingsBase Load(string filename, Type type)
        {
            // The caller must pass the same concrete type that was used to save the file.
            XmlSerializer s = new XmlSerializer(type);
            using (StreamReader sr = new StreamReader(filename))
            {
                return (SettingsBase)s.Deserialize(sr);
            }
        }
    }
}
