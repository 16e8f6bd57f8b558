/*
 * XML-serializable settings for the account transaction import. Public wrapper properties expose
 * the base columns and options under their own element names so XmlSerializer can read and write
 * them. The possibilities list is a static list built on first use with one Xls specification and
 * shared by every instance. ColumnFormat resolves parser ids through the Predefined singleton.
 * TypeSpecificationStatic checks a file extension against the same list.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

using GALRIRIX.Economic.Import;
using OBVEVO.Data;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    /// <summary>
    /// Настройки импорта/экспорта проводок касс и банков
    /// for Import
    /// </summary>
    [Serializable]
    [XmlRoot(Namespace = "Settings")]
    [XmlInclude(typeof(Options))]
    [XmlInclude(typeof(ColumnFormat))]
    public class Settings : SettingsBase
    {
        /// <summary>
        /// Starts with an Options instance, the type that options_for_save casts to.
        /// </summary>
        public Settings() { options = new Options(); }


        // ---Обертки для сериализации ---
        [XmlArray(ElementName = "ColumnFormats"), XmlArrayItem(typeof(ColumnFormat))]
        public ArrayList columns_for_save { get { return columns; } set { columns = value; } }


        /// <summary>
        /// The getter casts the base options to Options, and the setter stores the deserialized
        /// value back into the base field.
        /// </summary>
        [XmlElement("options")]
        public Options options_for_save { get { return (Options)options; } set { options = value; } }
        // --------------------------





        public override void FixParsers()
        {
            base.FixParsers();
        }


        /// <summary>
        /// Excluded from XML because every instance returns the same static list.
        /// </summary>
        [XmlIgnore]
        public override ArrayList Possibilities
        {
            get { return PossibilitiesStatic; }
        }
        static ArrayList possibilities;
        public static ArrayList PossibilitiesStatic
        {
            get
            {
                if (possibilities == null)
                {
                    possibilities = new ArrayList();
                    // The list holds only this Xls specification, so only its extension passes
                    // IsExtensionOfImport.
                    possibilities.Add(new GALRIRIX.Economic.Import.Xls.Specification());
                }
                return possibilities;
            }
        }


        public override ColumnFormatBase CreateColumn() { return new ColumnFormat(); }



        /// <summary>
        /// Deserializes through SettingsBase.Load with this type and casts the result.
        /// </summary>
        public static Settings Load(string filename) { return (Settings)SettingsBase.Load(filename, typeof(Settings)); }
    }


    [Serializable]
    public class ColumnFormat : ColumnFormatBase
    {
        public ColumnFormat() { }
        public ColumnFormat(string name, ArrayList parsers, bool mandatory) : base(name, parsers, mandatory) { }

        public override ICellParser FindParserById(char id)
        {
            // Every column resolves ids through the one shared Predefined instance.
            return Predefined.Instance.FindParserById(id);
        }
    }

    /// <summary>
    /// Файловые расширения, поддерживаемые данным видом EOImport-а
    /// </summary>
    public abstract class TypeSpecificationStatic
    {
        /// <summary>
        /// Case and surrounding spaces are ignored, and a leading dot is accepted. For example,
        /// "xls" and " .XLS" both match a specification whose Extension is "xls".
        /// </summary>
        public static bool IsExtensionOfImport(string extension)
        {
            string ex = extension.Trim().ToLower();
            // Entries that are not FileTypeSpecification are skipped.
            foreach (object t in Settings.PossibilitiesStatic)
                if (t is FileTypeSpecification)
                {
                    string cex = (t as FileTypeSpecification).Extension.Trim().ToLower();
                    if (ex == cex || ex == "." + cex) return true;
                }
            return false;
        }
    }


}
