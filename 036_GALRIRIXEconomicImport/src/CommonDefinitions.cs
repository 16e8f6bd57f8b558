/*
 * Defines the import options, the abstract type specifications and a base class for data-editing
 * panels. Each option is an Option object holding a name and Checked/Enabled flags, and the
 * boolean properties of OptionsBase read and write straight through to those objects. The Option
 * fields and ListOptions are marked XmlIgnore, so XmlSerializer stores only the boolean
 * properties. Type specifications create an importer or a source batch from SettingsBase and build
 * tab-separated titles for a recently-used list. PanelItem supplies lenient parsing and formatting
 * helpers.
 */
using System;
using System.Windows.Forms;
using OBVEVO.Common;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Each bool property is a view onto one Option field. Assigning a new object to that field, as
    /// Load does, changes what the property reports and where later writes go.
    /// </summary>
    [Serializable]
    public class OptionsBase
    {
        public bool DoNotCheckDuplicates
        {
            get { return OptDoNotCheckDuplicates.Checked; }
            set { OptDoNotCheckDuplicates.Checked = value; }
        }

        public bool VerboseOutput
        {
            get { return OptVerboseOutput.Checked; }
            set { OptVerboseOutput.Checked = value; }
        }

        public bool DoNotNoteImportSource
        {
            get { return OptDoNotNoteImportSource.Checked; }
            set { OptDoNotNoteImportSource.Checked = value; }
        }

        public bool DoWriteAbsolutePathForFile
        {
            get { return OptWriteAbsolutePathForFile.Checked; }
            set { OptWriteAbsolutePathForFile.Checked = value; }
        }

        /// <summary>
        /// Exposes Enabled rather than Checked. For this option Enabled starts as false, unlike the
        /// other three options.
        /// </summary>
        public bool DoWriteAbsolutePathForFileEnabled
        {
            get { return OptWriteAbsolutePathForFile.Enabled; }
            set { OptWriteAbsolutePathForFile.Enabled = value; }
        }

        public bool DoNotNoteImportSourceEnabled
        {
            get { return OptDoNotNoteImportSource.Enabled; }
            set { OptDoNotNoteImportSource.Enabled = value; }
        }

        [System.Xml.Serialization.XmlIgnore]
        public Option OptDoNotCheckDuplicates = new Option("Не контроллировать конфликты — импортировать всё") { Enabled = true };

        [System.Xml.Serialization.XmlIgnore]
        public Option OptVerboseOutput = new Option("Показывать в журнале импорта подробную информацию на каждый элемент") { Enabled = true };

        /// <summary>
        /// Starts checked, so by default the import source is not noted. The absolute-path option
        /// below starts unchecked and disabled.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Option OptDoNotNoteImportSource = new Option("Не записывать в примечания информацию об источнике импорта") { Checked = true, Enabled = true };

        [System.Xml.Serialization.XmlIgnore]
        public Option OptWriteAbsolutePathForFile = new Option("Записывать в примечания полный путь к файлу") { Checked = false, Enabled = false };

        public OptionsBase()
        {
            // Built from the current field objects. Load later replaces those fields with copies
            // and puts the copies in this array in place of the old objects.
            listOptions = new Option[4] { OptDoNotCheckDuplicates, OptVerboseOutput, OptDoNotNoteImportSource, OptWriteAbsolutePathForFile };
        }

        /// <summary>
        /// this() runs first, so the four default options and listOptions exist before Load
        /// replaces the options with copies taken from o.
        /// </summary>
        public OptionsBase(OptionsBase o)
            : this()
        {
            Load(o);
        }

        [System.Xml.Serialization.XmlIgnore]
        private Option[] listOptions;
        [System.Xml.Serialization.XmlIgnore]
        public virtual Option[] ListOptions
        {
            get { return listOptions; }
            set { listOptions = value; }
        }

        #region Serialization
        /// <summary>
        /// Requires o and its four Option fields to be non-null. Copying keeps later changes on
        /// this instance from reaching o's objects.
        /// </summary>
        public void Load(OptionsBase o)
        {
            OptDoNotCheckDuplicates = o.OptDoNotCheckDuplicates.Copy();
            OptVerboseOutput = o.OptVerboseOutput.Copy();
            OptDoNotNoteImportSource = o.OptDoNotNoteImportSource.Copy();
            OptWriteAbsolutePathForFile = o.OptWriteAbsolutePathForFile.Copy();
            Option[] copies = { OptDoNotCheckDuplicates, OptVerboseOutput, OptDoNotNoteImportSource, OptWriteAbsolutePathForFile };
            // Each element of listOptions is replaced by the copy with the same Name. An element
            // that matches no copy, such as one supplied through the ListOptions setter, is kept
            // as it is. Example: the default array of four options becomes the four new copies in
            // the same order.
            listOptions = Array.ConvertAll(listOptions, opt => Array.Find(copies, c => c.Equals(opt)) ?? opt);
        }
        #endregion
    }

    /// <summary>
    /// Pairs a name with two flags. Equality and hashing depend only on Name.
    /// </summary>
    public class Option
    {
        private string name;
        private bool check;
        private bool enab;

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public bool Checked
        {
            get { return check; }
            set { check = value; }
        }

        public bool Enabled
        {
            get { return enab; }
            set { enab = value; }
        }

        /// <summary>
        /// Leaves Name null. GetHashCode needs a non-null Name, and Equals returns false for such
        /// an object.
        /// </summary>
        public Option()
        {
            ;
        }

        public Option(string name)
        {
            this.Name = name;
        }

        public Option Copy()
        {
            // Returns a separate object, so changing the copy's flags leaves the source unchanged.
            return new Option(Name) { Checked = Checked, Enabled = Enabled };
        }

        public override bool Equals(object obj)
        {
            Option o = obj as Option;

            // An Option whose own Name is null or empty is unequal to everything, including
            // itself.
            if (o == null || String.IsNullOrEmpty(Name)) { return false; }

            return Name.Equals(o.Name);
        }

        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }
    }

    #region Type specification

    /// <summary>
    /// Базовый класс для всех спецификаций типов импортируемых файлов.
    /// </summary>
    public abstract class TypeSpecification
    {       
        public SourceType type;
        public string Description;

        /// <summary>
        /// Derived types implement this factory. StepAssemblyBase goes straight to the import page
        /// when it returns non-null, and builds a source batch otherwise.
        /// </summary>
        public abstract AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home);

        public abstract ISourceBatch CreateSourceBatch(SettingsBase settings);

        public TypeSpecification(SourceType type, string Description)
        {
            this.type = type;
            this.Description = Description;
        }

        public override string ToString()
        {
            return this.Description;
        }

        public virtual String BuildTitleForRecentUsedList(SettingsBase settings)
        {            
            // This default title uses no tab layout; derived types override it with
            // FillTitleForRecentUsedList.
            return String.Format("типа {0}", Description);            
        }

        protected String FillTitleForRecentUsedList(String desc, String src, String rest)
        {
            // Index 0 is the separator, so the result is desc, src and rest joined by tabs.
            // Example: "Excel", "a.xls", "C:\d\a.xls" gives "Excel\ta.xls\tC:\d\a.xls".
            return String.Format("{1}{0}{2}{0}{3}", "\t", desc, src, rest);
        }
    }

    /// <summary>
    /// Базовый класс для спецификаций типов файлов.
    /// </summary>
    public abstract class FileTypeSpecification : TypeSpecification
    {
        public FileTypeSpecification(SourceType type, string Description, string Extension, String DialogString)
            : base(type, Description)
        {
            // The extension is upper-cased here, so Equals compares only the upper-case form;
            // DialogString is kept and compared as given.
            this.Extension = Extension.ToUpper();
            this.DialogString = DialogString;
        }

        /// <summary>
        /// Текстовое представление для типа файла используется для верхней таблицы окна диалога выбора источника импорта.
        /// </summary>
        public string Extension;

        public string DialogString;

        public override String BuildTitleForRecentUsedList(SettingsBase settings)
        {
            // The middle column shows only the file name and the last column shows the full path
            // from settings.
            String toprint = System.IO.Path.GetFileName(settings.file_name);
            return FillTitleForRecentUsedList(Description, toprint, settings.file_name);
        }

        public override bool Equals(object obj)
        {
            // Two file specifications are equal when Extension and DialogString match; type and
            // Description are not compared. Any other object falls back to object.Equals, since
            // TypeSpecification does not override it.
            if (obj is FileTypeSpecification)
            {
                FileTypeSpecification fts = obj as FileTypeSpecification;

                if (fts.Extension == Extension && fts.DialogString == DialogString)
                    return true;
                else
                    return false;
            }
            else
            {
                return base.Equals(obj);
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    /// <summary>
    /// Базовый класс для спецификаций типов источников импорта из 1С
    /// </summary>
    public abstract class app1CTypeSpecification : TypeSpecification
    {
        public app1CTypeSpecification(SourceType type, string Description)
            : base(type, Description)
        {

        }

        public override String BuildTitleForRecentUsedList(SettingsBase settings)
        {
            // For 1C sources, file_name goes in the middle column and info_base in the last.
            return FillTitleForRecentUsedList(Description, settings.file_name, settings.info_base);
        }
    }    

    #endregion

    /// <summary>
    /// Base for item editing panels. CurrentType returns null and DataSave/DataLoad do nothing
    /// unless a derived panel overrides them.
    /// </summary>
    public class PanelItem : UserControl
    {
        public virtual Type CurrentType
        {
            get { return null; }
        }

        public virtual void DataSave(IEconomicItem item)
        {
        }

        public virtual void DataLoad(IEconomicItem item)
        {
        }

        protected double ParseDouble(String text)
        {
            // TryParse sets d to 0 when parsing fails, so bad or empty text yields 0. Parsing uses
            // the current culture.
            double d;
            double.TryParse(text, out d);
            return d;
        }

        /// <summary>
        /// Same parse as ParseDouble, but failure gives null, so empty input can be told apart from
        /// a real 0.
        /// </summary>
        protected double? ParseDoubleOrNull(String text)
        {
            double d;            

            if (double.TryParse(text, out d))
            {
                return d;
            }

            return null;
        }

        protected int ParseInt(String text)
        {
            int i;
            int.TryParse(text, out i);
            return i;
        }

        protected int? ParseIntOrNull(String text)
        {
            int i;            

            if (int.TryParse(text, out i))
            {
                return i;
            }

            return null;
        }

        protected DateTime ParseDate(String text)
        {
            // Failure leaves d at DateTime.MinValue, which GetText(DateTime) turns back into an
            // empty string.
            DateTime d;
            DateTime.TryParse(text, out d);
            return d;
        }

        protected DateTime? ParseDateOrNull(String text)
        {
            DateTime d;            

            if (DateTime.TryParse(text, out d))
            {
                return d;
            }

            return null;
        }

        protected String GetText(object value)
        {
            if (value != null)
                return value.ToString();
            else
                return String.Empty;
        }

        protected String GetText(DateTime date)
        {           
            // A date whose day part is DateTime.MinValue gives an empty string. Any other date
            // gives the short date in the current culture, without the time.
            if (!(date.Date > DateTime.MinValue))
                return String.Empty;

            return date.Date.ToShortDateString();            
        }

        protected String GetText(DateTime? date)
        {            
            // A null date gives an empty string; otherwise the DateTime overload is used.
            if (date.HasValue)
                return GetText(date.Value);

            return String.Empty;
        }

    }

}
