/*
 * Holds one import template's settings and saves or loads them as XML. The saved source type picks
 * a TypeSpecification from Possibilities, which derived classes supply, and that specification
 * builds the title for the recent-templates list. Columns, options and the password are not
 * serialized.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml.Serialization;

namespace GALRIRIX.Economic.Import
{
    [Serializable]
    public abstract class SettingsBase
    {
        #region ImportFormatBase Format
        [XmlIgnore]
        public TypeSpecification Specification
        {
            get
            {
                // Returns the first possibility whose type equals the saved type, or null; the
                // base Possibilities is a fresh empty list, so without an override this is null.
                foreach (TypeSpecification ts in Possibilities)
                    if (ts.type == type) return ts;

                return null;
            }
        }
        #endregion
        #region ArrayList Possibilities
        [XmlIgnore]
        public virtual ArrayList Possibilities
        {
            get
            {
                return new ArrayList();
            }
        }
        #endregion

        public SourceType type;

        public string file_name = "";

        public string info_base = "";
        public string login_name = "";
        [XmlIgnore] public string login_pwd = "";

        public int saved_line;
        public int first_line;
        public int start_page;

        [XmlIgnore]
        public OptionsBase options;

        public GALRIRIX.Economic.Import.CSVTools.CSVProperties CsvProperty;

        // Строка, которая будет отображена в списке
        // последних использованных шаблонов.
        [XmlIgnore]
        public string TitleForRecentUsedList
        {
            get
            {
                // Needs a matching Specification; when it is null this throws
                // NullReferenceException.
                return Specification.BuildTitleForRecentUsedList(this);
            }
        }

        // сами колонки (чтобы их можно было редактировать)
        [XmlIgnore]
        public ArrayList columns = new ArrayList();

        #region ColumnFormatBase FindColumnForParser(ICellParser parser)
        /// <summary>
        /// Matches through ArrayList.Contains, so the parser must be the same object or equal by
        /// its own Equals; the first column holding it is returned.
        /// </summary>
        public ColumnFormatBase FindColumnForParser(ICellParser parser)
        {
            foreach (ColumnFormatBase cf in columns)
                if (cf.Parsers.Contains(parser)) return cf;

            return null;
        }
        #endregion

        #region CreateColumn()
        public virtual ColumnFormatBase CreateColumn()
        {
            return null;
        }
        #endregion

        #region FixParsers()
        public virtual void FixParsers()
        {
        }
        #endregion

        #region FindColumnFormatByName(string name)
        public ColumnFormatBase FindColumnFormatByName(string name)
        {
            foreach (ColumnFormatBase cf in columns)
            {
                // String.Compare here is case-sensitive and culture-aware; the first column with
                // that name wins.
                if (String.Compare(cf.Name, name) == 0) return cf;
            }
            return null;
        }
        #endregion
        #region public void FixParserByParser(ICellParser parser_to, ICellParser parser_from)
        /// <summary>
        /// Adds parser_to to parser_from's column only when parser_to has no column yet: with
        /// columns {A, B} and {C}, calling it with D and C gives {C, D}.
        /// </summary>
        protected void FixParserByParser(ICellParser parser_to, ICellParser parser_from)
        {
            ColumnFormatBase cf_to = FindColumnForParser(parser_to);
            ColumnFormatBase cf_from = FindColumnForParser(parser_from);

            if (cf_to == null && cf_from != null)
            {
                cf_from.Parsers.Add(parser_to);
            }
        }
        #endregion

        #region public void Save(string filename)
        public virtual void Save(string filename)
        {
            // Serializes with the runtime type, so the derived class's fields are written; an
            // existing file is overwritten.
            XmlSerializer s = new XmlSerializer(GetType());
            using (StreamWriter w = new StreamWriter(filename))
            {
                s.Serialize(w, this);
            }
        }

        /// <summary>
        /// type must be the concrete settings class that wrote the file, or Deserialize throws.
        /// </summary>
        public static SettingsBase Load(string filename, Type type)
        {
            XmlSerializer s = new XmlSerializer(type);
            using (StreamReader r = new StreamReader(filename))
            {
                return (SettingsBase)s.Deserialize(r);
            }
        }
        #endregion
    }
}
