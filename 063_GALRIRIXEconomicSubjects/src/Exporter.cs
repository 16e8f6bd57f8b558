/*
 * Exports a sequence of subjects to a file or text as semicolon-separated text or XML, reporting
 * progress through the LongProcess progress calls. AbstractExporterBase holds the source
 * enumeration and its count, which the constructors fill from a caller-given value, from an
 * IList's Count, or from a home's EconomicItems list, and it supplies builders for the start,
 * per-item and finish messages. Each concrete Do starts progress with m_Count, writes each item
 * that is an ISubject, reports it with its 1-based position, stops early when a progress call asks
 * to, and otherwise reports completion. ExporterToXMLFile opens its own file writer, lends it to
 * the inherited XML loop through m_XmlWriter, then clears and closes it.
 */
using System.IO;
using System.Text;
using System.Xml;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Base for exporters: subclasses implement Do and use m_Subjects, m_Count and the
    /// Create*Message helpers to report progress.
    /// </summary>
    public abstract class AbstractExporterBase : LongProcess
    {
        /// <summary>
        /// The start message is built only when MessageText is read, using the count and the word
        /// ending that WordEnding.Objects picks for that count.
        /// </summary>
        private class StartMessageBuilder : IMessageBuilder
        {
            private int m_Count;

            public StartMessageBuilder(int count)
            {
                m_Count = count;
            }

            public string MessageText
            {
                get
                {
                    return
                        string.Format("Начинаю экспорт ({0} {1})"
                        , m_Count
                        , WordEnding.Objects.GetWordEnding(m_Count));
                }
            }
        }

        /// <summary>
        /// Per-item message: the position number, then the subject's list name in angle brackets,
        /// as in "3 : &lt;name&gt;".
        /// </summary>
        private class InfoMessageBuilder : IMessageBuilder
        {
            private ISubject m_Subject;

            private int num;

            public InfoMessageBuilder(ISubject em, int num)
            {
                m_Subject = em;

                this.num = num;
            }

            public string MessageText
            {
                get
                {
                    return string.Format("{0} : <{1}>", num, SubjectUtil.NameForList(m_Subject));
                }
            }
        }

        private class FinishMessageBuilder : IMessageBuilder
        {
            public string MessageText
            {
                get
                {
                    return "Экспортировано всё";
                }
            }
        }

        /// <summary>
        /// May hold objects that are not ISubject; the Do loops skip those but still advance the
        /// position number past them.
        /// </summary>
        protected System.Collections.IEnumerable m_Subjects;

        /// <summary>
        /// Progress total; with the enumerable constructor it is whatever the caller passes and is
        /// not checked against the number of items actually enumerated.
        /// </summary>
        protected int m_Count;

        public abstract override void Do();

        /// <summary>
        /// Конструктор по исходному перечислению субъектов для
        /// экспорта, и их количеству
        /// </summary>
        public AbstractExporterBase(System.Collections.IEnumerable Subjects, int Count)
        {
            this.m_Subjects = Subjects;
            this.m_Count = Count;
        }

        /// <summary>
        /// Конструктор по исходному списку субъектов для
        /// экспорта. Количество берётся из длины списка.
        /// </summary>
        public AbstractExporterBase(System.Collections.IList Subjects)
        {
            this.m_Subjects = Subjects;
            // The count is taken once here, so items added to the list later are enumerated but
            // not reflected in the progress total.
            this.m_Count = Subjects.Count;
        }

        /// <summary>
        /// Конструктор по исходному <seealso cref="IESHome"/> для
        /// экспорта.
        /// </summary>
        public AbstractExporterBase(IESHome home)
        {
            // EconomicItems is read once and the same list feeds both fields, so the source and
            // its count come from one snapshot.
            System.Collections.IList list = home.EconomicItems;
            this.m_Subjects = list;
            this.m_Count = list.Count;
        }

        /// <summary>
        /// Создание информативного сообщения для записи очередного 
        /// субъекта в файл
        /// </summary>
        protected IMessageBuilder CreateInfoMessage(ISubject em, int num)
        {
            return new InfoMessageBuilder(em, num);
        }

        /// <summary>
        /// Создание сообщения об экспорте всех субъектов.
        /// </summary>
        protected IMessageBuilder CreateFinishMessage()
        {
            return new FinishMessageBuilder();
        }

        /// <summary>
        /// Создание сообщения о начале экспорта.
        /// </summary>
        protected virtual IMessageBuilder CreateStartMessage()
        {
            // Virtual so the file exporters can replace it with a message that also names the
            // target file.
            return new StartMessageBuilder(m_Count);
        }
    }

    
    /// <summary>
    /// Adds a target file name and a flag that decides whether the start message shows the full
    /// path or only the file name.
    /// </summary>
    public abstract class AbstractExporterToFileBase : AbstractExporterBase
    {
        public class StartMessageBuilder : IMessageBuilder
        {
            private int m_Count;
            private string m_fname;
            private bool m_WriteAbsolutePathForFile;

            public StartMessageBuilder(int count, string fname, bool WriteAbsolutePathForFile)
            {
                m_Count = count;
                m_fname = fname;
                m_WriteAbsolutePathForFile = WriteAbsolutePathForFile;
            }

            public string MessageText
            {
                get
                {
                    // For example, with the flag false and m_fname "C:\out\subjects.csv",
                    // Path.GetFileName gives "subjects.csv".
                    string file_name = m_WriteAbsolutePathForFile ?
                        m_fname
                        : Path.GetFileName(m_fname);
                    return
                        string.Format("Начинаю экспорт ({0} {1}) в файл\r\n \"{2}\""
                        , m_Count
                        , WordEnding.Objects.GetWordEnding(m_Count)
                        , file_name
                        );
                }
            }
        }


        protected string m_FileName;

        public abstract override void Do();

        /// <summary>
        /// Public field defaulting to true; it can be changed after construction up to the call of
        /// Do, because CreateStartMessage reads it only then.
        /// </summary>
        public bool WriteAbsolutePathForFile = true;

        public AbstractExporterToFileBase(System.Collections.IEnumerable Subjects, int Count, string fname)
            : base(Subjects, Count)
        {
            this.m_FileName = fname;
        }

        public AbstractExporterToFileBase(System.Collections.IList Subjects, string fname)
            : base(Subjects)
        {
            this.m_FileName = fname;
        }

        public AbstractExporterToFileBase(IESHome home, string fname)
            : base(home)
        {
            this.m_FileName = fname;
        }

        public AbstractExporterToFileBase(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(home)
        {
            this.m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }

        /// <summary>
        /// Replaces the base start message so file exports report the target file as well as the
        /// count.
        /// </summary>
        protected override IMessageBuilder CreateStartMessage()
        {
            return new AbstractExporterToFileBase.StartMessageBuilder(m_Count, m_FileName, WriteAbsolutePathForFile);
        }

    }

    /// <summary>
    /// Writes a header row and then one row per subject through SubjectUtil.WriteToCsv.
    /// </summary>
    public class ExporterToCSV : AbstractExporterToFileBase
    {
        /// <summary>
        /// The same separator is passed to the header and to SubjectUtil.WriteToCsv, so header
        /// columns line up with data columns.
        /// </summary>
        private const string SEPARATOR = ";";

        public ExporterToCSV(System.Collections.IEnumerable Subjects, int Count, string fname)
            : base(Subjects, Count, fname)
        {
        }

        public ExporterToCSV(System.Collections.IList Subjects, string fname)
            : base(Subjects, fname)
        {
        }
        public ExporterToCSV(IESHome home, string fname)
            : base(home, fname)
        {
        }

        public ExporterToCSV(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(home, fname, WriteAbsolutePathForFile)
        {
        }

        /// <summary>
        /// Four column titles joined by SEPARATOR; only the last is written with WriteLine, ending
        /// the header row.
        /// </summary>
        private void FileTitle(TextWriter tw)
        {
            tw.Write("Краткое наименование K_NAME");
            tw.Write(SEPARATOR);
            tw.Write("Почтовый индекс (юрид) INDEX");
            tw.Write(SEPARATOR);
            tw.Write("Адрес (юрид) ADRESS");
            tw.Write(SEPARATOR);
            tw.WriteLine("Email");
        }

        public override void Do()
        {
            // The false argument overwrites an existing file; Encoding.Default is the system code
            // page. The writer is created before try, so a failure to open throws before anything
            // needs closing.
            TextWriter tw = new StreamWriter(m_FileName, false, Encoding.Default);
            try
            {
                FileTitle(tw);
                ProcessProgress_Start(m_Count, CreateStartMessage());
                int num = 1;
                // num advances for every element, including skipped non-ISubject ones, so message
                // numbers match positions in the source.
                foreach (object obj in m_Subjects)
                {
                    ISubject s = obj as ISubject;
                    if (s != null)
                    {
                        SubjectUtil.WriteToCsv(tw, s, SEPARATOR);
                        // Returning here still runs the finally block, so the file is closed; the
                        // finish message is not sent after a stop.
                        if (ProcessProgress_DoStop(m_Count, num, CreateInfoMessage(s, num)))
                            return;
                    }
                    num++;
                }
                // The finish call passes m_Count as both total and position, whatever number of
                // rows was actually written.
                ProcessProgress_Finish(m_Count, m_Count, CreateFinishMessage());
            }
            finally
            {
                tw.Close();
            }
        }
    }


    /// <summary>
    /// Writes subjects into an XmlWriter inside an EconomicMembers root element; the writer comes
    /// from the constructor or from a subclass before Do runs.
    /// </summary>
    public class ExporterToXMLWriter : AbstractExporterBase
    {
        /// <summary>
        /// Must be set when Do runs; in this class only the constructor taking a writer sets it,
        /// and ExporterToXMLFile assigns it inside its own Do.
        /// </summary>
        protected System.Xml.XmlWriter m_XmlWriter;

        public ExporterToXMLWriter(System.Collections.IEnumerable Subjects, int Count)
            : base(Subjects, Count)
        {
        }

        public ExporterToXMLWriter(System.Collections.IList Subjects)
            : base(Subjects)
        {
        }

        public ExporterToXMLWriter(IESHome home)
            : base(home)
        {
        }

        public ExporterToXMLWriter(System.Collections.IList Subjects, System.Xml.XmlWriter writer)
            : base(Subjects)
        {
            this.m_XmlWriter = writer;
        }

        /// <summary>
        /// Экспорт списка данных <see cref="ISubject"/> в строку
        /// в формате xml
        /// </summary>
        public static string WriteToXMLString(System.Collections.IList Subjects)
        {
            // The StringWriter collects everything the indented XmlTextWriter produces, and its
            // ToString after Do is the returned XML text.
            StringWriter sw = new StringWriter();
            XmlTextWriter tw = new XmlTextWriter(sw);
            tw.Formatting = Formatting.Indented;
            ExporterToXMLWriter exporter = new ExporterToXMLWriter(Subjects, tw);
            exporter.Do();
            return sw.ToString();
        }

        public override void Do()
        {
            try
            {
                // The document start and root element are written before progress starts, so they
                // are present even if the first item stops the export.
                this.m_XmlWriter.WriteStartDocument();
                this.m_XmlWriter.WriteStartElement("EconomicMembers");
                ProcessProgress_Start(m_Count, CreateStartMessage());
                int num = 1;
                foreach (object obj in m_Subjects)
                {
                    ISubject s = obj as ISubject;
                    if (s != null)
                    {
                        SubjectUtil.WriteToXml(m_XmlWriter, s);
                        if (ProcessProgress_DoStop(this.m_Count, num, CreateInfoMessage(s, num)))
                            return;
                    }
                    num++;
                }
                ProcessProgress_Finish(this.m_Count, this.m_Count, CreateFinishMessage());
            }
            finally
            {
                // Runs after a normal end, an early stop or an exception, writing the root end tag
                // in full form rather than as a self-closing tag.
                this.m_XmlWriter.WriteFullEndElement();
            }
        }

    }


    /// <summary>
    /// XML exporter that owns its target file, creating a fresh XmlTextWriter on each call to Do.
    /// </summary>
    public class ExporterToXMLFile : ExporterToXMLWriter
    {
        private string m_FileName;
        public bool WriteAbsolutePathForFile = true;

        public ExporterToXMLFile(System.Collections.IEnumerable Subjects, int Count, string fname)
            : base(Subjects, Count)
        {
            this.m_FileName = fname;
        }

        public ExporterToXMLFile(System.Collections.IList Subjects, string fname)
            : base(Subjects)
        {
            this.m_FileName = fname;
        }

        public ExporterToXMLFile(IESHome home, string fname)
            : base(home)
        {
            this.m_FileName = fname;
        }

        public ExporterToXMLFile(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(home)
        {
            this.m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }

        public override void Do()
        {
            // Created before try so the finally block always has a writer to close; the file uses
            // the system default encoding.
            XmlTextWriter xmlWriter = new XmlTextWriter(m_FileName, System.Text.Encoding.Default);
            try
            {
                xmlWriter.Formatting = Formatting.Indented;
                // Hands the writer to the inherited loop through the shared field that base.Do
                // reads.
                m_XmlWriter = xmlWriter;
                base.Do();
            }
            finally {
                // Cleared before closing so the instance keeps no reference to a closed writer; a
                // later Do opens a new one.
                m_XmlWriter = null;
                xmlWriter.Flush();
                xmlWriter.Close();
            }
        }

        /// <summary>
        /// Reuses the file exporter's start message so XML file exports name their file the same
        /// way CSV exports do.
        /// </summary>
        protected override IMessageBuilder CreateStartMessage()
        {
            return new AbstractExporterToFileBase.StartMessageBuilder(m_Count, m_FileName, WriteAbsolutePathForFile);
        }
    }
}
