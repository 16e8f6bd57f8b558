/*
 * XML-serializable import settings for account transactions. The constructor installs an Options
 * instance, and the *_for_save properties expose the base class's columns and options so
 * XmlSerializer writes them as ColumnFormats and options. The XmlInclude attributes let the
 * serializer handle the concrete Options and ColumnFormat types. Supported file types come from
 * one static list shared by all instances.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    [Serializable]
    [XmlRoot(Namespace = "Settings")]
    [XmlInclude(typeof(Options))]
    [XmlInclude(typeof(ColumnFormat))]
    public class Settings : SettingsBase
    {
        public Settings()
            : base()
        {
            options = new Options();
        }

        [XmlArray(ElementName = "ColumnFormats"), XmlArrayItem(typeof(ColumnFormat))]
        public ArrayList columns_for_save { get { return columns; } set { columns = value; } }
        [XmlElement("options")]
        public Options options_for_save { get { return (Options)options; } set { options = value; } }

        #region FixParsers
        /// <summary>
        /// Исправление уже ссылающихся на ...
        /// (парсеров в колонках файла настроек)
        /// </summary>
        public override void FixParsers()
        {
            base.FixParsers();
        }
        #endregion

        #region Properties

        #region Possibilities
        [XmlIgnore]
        public override ArrayList Possibilities
        {
            get { return PossibilitiesStatic; }
        }
        public static ArrayList PossibilitiesStatic
        {
            get
            {
                // The list is built once, on first read. At creation it holds a single Xls
                // Specification, which TypeSpecificationStatic checks extensions against.
                if (_PossibilitiesStatic == null)
                {
                    _PossibilitiesStatic = new ArrayList();
                    _PossibilitiesStatic.Add(new GALRIRIX.Economic.Import.Xls.Specification());
                }
                return _PossibilitiesStatic;
            }
        }
        private static ArrayList _PossibilitiesStatic;
        #endregion
        #endregion

        //Объявленные здесь значения
        #region CreateColumn
        public override ColumnFormatBase CreateColumn()
        {
            // New columns are this namespace's ColumnFormat, so their parser ids resolve through
            // Predefined.
            return new ColumnFormat();
        }
        #endregion

        #region Load
        public new static Settings Load(String filename)
        {
            // Hides the base Load. Passing typeof(Settings) lets the result be cast back to this
            // type.
            return (Settings)SettingsBase.Load(filename, typeof(Settings));
        }
        #endregion
    }
}
