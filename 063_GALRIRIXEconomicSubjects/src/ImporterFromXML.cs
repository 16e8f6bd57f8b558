/*
 * Imports legal and natural persons from XML into a home; ImporterFromXMLString supplies the
 * reader from XML text that it keeps in m_FileName. ImportFromXMLBase.Do(reader, stream, ...)
 * walks every node, and each LegalPerson or NaturalPerson element opens a transaction, creates a
 * new subject in the home, fills it from the reader, adds an import note and blocker, then
 * commits. The fields line_num, line_pos, process_length and process_pos carry the current element
 * position and progress between these steps and the message builders. A duplicate at commit goes
 * to a replaceable handler: the default warns, registers a conflict and rolls back, while the
 * merge handler merges into the existing item and continues.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Collections;
using System.Windows.Forms;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Common.LongProcessForms;
using OBVEVO.Common.CS.DAL;
using OBVEVO.Common.CS.USettings;

using GALRIRIX.Economic.Import;

using GALRIRIX.Economic.Subjects.Merger;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects
{


    /// <summary>
    /// Shared XML import logic; subclasses set process_length and supply a reader to Do(xmlReader,
    /// BaseStream, ...).
    /// </summary>
    public abstract class ImportFromXMLBase : AbstractImporterFromFileBase
    {
        /// <summary>
        /// Progress total: a stream length, or a line count when no stream is given; it must be set
        /// before the shared Do runs.
        /// </summary>
        protected long process_length;
        /// <summary>
        /// Progress position, updated after each element is handled.
        /// </summary>
        protected long process_pos;
        /// <summary>
        /// Line and column of the current element, captured before it is read so messages and notes
        /// point at its start.
        /// </summary>
        protected int line_num;
        protected int line_pos;

        public abstract override void Do();

        public ImportFromXMLBase(IESHome home, string fname)
            : base(new SubjectsImporterResolve(home), fname)
        {
        }

        public ImportFromXMLBase(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(new SubjectsImporterResolve(home), fname, WriteAbsolutePathForFile)
        {
        }
        public class InfoMessageBuilder : IMessageBuilder
        {
            protected ISubject m_Subject;
            protected int line_number;
            protected int line_position;

            public InfoMessageBuilder(ISubject em, int line_num, int line_pos)
            {
                m_Subject = em;
                line_number = line_num;
                line_position = line_pos;
            }

            public virtual string MessageText
            {
                get
                {
                    // Position first, then line number, then the subject's list name.
                    return string.Format("{0}-я позиция {1}-й строки : <{2}>"
                        , line_position, line_number, SubjectUtil.NameForList(m_Subject));
                }
            }
        }
        /// <summary>
        /// Метод для синтаксического сахара
        /// </summary>
        public IMessageBuilder CreateInfoMessage(ISubject em, int line_num, int line_pos)
        {
            return new InfoMessageBuilder(em, line_num, line_pos);
        }

        public class TransactionWarningsMessageBuilder : InfoMessageBuilder
        {
            private System.Collections.IEnumerable m_warnings;

            public TransactionWarningsMessageBuilder
                (ISubject em, int line_num, int line_pos, System.Collections.IEnumerable warnings)
                : base(em, line_num, line_pos)
            {
                m_warnings = warnings;
            }

            public override string MessageText
            {
                get
                {
                    StringBuilder txt = new StringBuilder();
                    // A header with position, line and subject, then each warning on its own
                    // indented line.
                    txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й позиции {1}-й строки <{2}>",
                        line_position, line_number, SubjectUtil.NameForList(m_Subject));
                    foreach (string warning in m_warnings)
                    {
                        txt.Append("\r\n");
                        txt.Append("  ");
                        txt.Append(warning);
                    }
                    return txt.ToString();
                }
            }
        }
        /// <summary>
        /// Метод для синтаксического сахара
        /// </summary>
        public IMessageBuilder CreateTransactionWarningsMessage
            (ISubject em, int line_num, int line_pos, System.Collections.IEnumerable warnings)
        {
            return new TransactionWarningsMessageBuilder(em, line_num, line_pos, warnings);
        }

        public class AlreadyExistsMessageBuilder : InfoMessageBuilder
        {
            /// <summary>
            /// When true, the message gains a second line saying the stored data is replaced by the
            /// imported data.
            /// </summary>
            bool update_merge;
            public AlreadyExistsMessageBuilder(ISubject em, int line_num, int line_pos, bool um)
                : base(em, line_num, line_pos)
            {
                update_merge = um;
            }


            public override string MessageText
            {
                get
                {
                    string name = SubjectUtil.NameForList(m_Subject);
                    // The last placeholder is empty unless update_merge is set.
                    return string.Format("объект из {0}-й позиции {1}-й строки уже есть в базе (<{2}>){3}"
                        , line_position, line_number, name
                        , update_merge ? "\r\n   данные объекта в базе заменяются на импортируемые.." : "");
                }
            }
        }
        /// <summary>
        /// Метод для синтаксического сахара
        /// </summary>
        public IMessageBuilder CreateAlreadyExistsMessage(ISubject em, int line_num, int line_pos)
        {
            // Used by the default duplicate handler, which rolls back rather than merges.
            return new AlreadyExistsMessageBuilder(em, line_num, line_pos, false);
        }
        /// <summary>
        /// Метод для синтаксического сахара
        /// </summary>
        public IMessageBuilder CreateAlreadyExistsUpdateMessage(ISubject em, int line_num, int line_pos)
        {
            // Adds the replacement line to the duplicate message.
            return new AlreadyExistsMessageBuilder(em, line_num, line_pos, true);
        }
        /// <summary>
        /// Процесс окончательного добавления <seealso cref="ISubject"/> - em.
        /// При дубликате вызывается обработчик
        /// <seealso cref="m_ProcessDuplicatedSubjectException_DoStop"/>.
        /// </summary>
        /// <returns>true, если надо прервать работу, 
        /// false - продолжить
        /// </returns>
        public bool CommitAddSubject_DoStop(ISubject em, ITransaction t, int read_count, ref int add_count)
        {
            // On a duplicate the handler's result is returned directly, so add_count is not
            // incremented and no progress message is sent here.
            try
            {
                t.Commit();
            }
            catch (DuplicatedEconomicItemException de)
            {
                return m_ProcessDuplicatedSubjectException_DoStop(t, de, this);
            }
            // Reached only after a successful commit.
            add_count++;
            System.Collections.IEnumerable warnings = t.Warnings;
            // A non-null warnings value gives a warning message; null gives a plain progress
            // message.
            if (warnings != null)
            {
                if (ProcessWarning_DoStop(process_length, process_pos, CreateTransactionWarningsMessage(em, line_num, line_pos, warnings)))
                    return true;
            }
            else
            {
                if (ProcessProgress_DoStop(process_length, process_pos, CreateInfoMessage(em, line_num, line_pos)))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Virtual so the string importer can leave the file name out of the note.
        /// </summary>
        public virtual void AppendFileNameNote(StringBuilder txt)
        {
            txt.Append(" файла\r\n \"");
            txt.Append(WriteAbsolutePathForFile ? m_FileName : Path.GetFileName(m_FileName));
            txt.Append("\"");
        }

        /// <summary>
        /// Процесс установки свойств в прочитанном из xml файла субъекте.
        /// Если установлен флаг WriteImportSourceToNote, то в Note записываются данные
        /// об источнике импорта.
        /// </summary>
        private void ProcessSubjectSetProperties(ISubject em)
        {
            // Unlike the CSV importer, any note already read from the XML is kept and the import
            // stamp is appended after a separator line.
            if (this.WriteImportSourceToNote)
            {
                StringBuilder allnote = new StringBuilder();
                if (!string.IsNullOrEmpty(em.Note))
                {
                    allnote.Append(em.Note);
                    allnote.Append("\r\n---\r\n");
                }
                // The stamp holds the home's current time, the element's column and line, then
                // whatever AppendFileNameNote adds.
                allnote.Append(((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).TimeProvider.Now);
                allnote.Append(" Импортировано из ");
                allnote.Append(this.line_pos);
                allnote.Append("-й позиции ");
                allnote.Append(this.line_num);
                allnote.Append(" строки");
                AppendFileNameNote(allnote);
                em.Note = allnote.ToString();
            }

        }

        /// <summary>
        /// Установка Blocker субъекта, если он задан
        /// </summary>
        private void ProcessSubjectSetBlocker(ISubject em)
        {
            // The blocker is applied only when m_UseBlocker is non-empty and the subject
            // implements IBlocked.
            if (!string.IsNullOrEmpty(m_UseBlocker))
            {
                IBlocked bl = em as IBlocked;
                if (bl != null)
                {
                    bl.Blocker = m_UseBlocker;
                }
            }
        }

        /// <summary>
        /// Процесс импорта юридического лица.
        /// Создается транзакция, внутри неё создается новый
        /// экономический объект - юр.лицо, которое и добавляется
        /// в итоге к уже существующим. Далее вызывается процесс
        /// операции с транзакцией - <seealso cref="ProcessSubjectSetProperties"/>
        /// и <seealso cref="CommitAddSubject_DoStop"/>
        /// </summary>
        /// <returns>true, если надо прервать работу, 
        /// false - продолжить
        /// </returns>
        public bool ProcessLegalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
        {
            // The transaction and new legal person exist before reading, so the XML is read
            // straight into the object that will be committed.
            ITransaction t = ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).StartTransaction();
            ILegalPerson lp = ((IESHome)ImporterResolve.Home).AddLegalPerson(t);
            LegalPersonUtil.ReadFromXml(xmlReader, lp);
            ProcessSubjectSetProperties(lp);
            ProcessSubjectSetBlocker(lp);
            // read_count grows before commit, so it includes elements later rejected as
            // duplicates.
            read_count++;
            return CommitAddSubject_DoStop(lp, t, read_count, ref add_count);
        }


        /// <summary>
        /// Процесс импорта физического лица
        /// </summary>
        /// <returns>true, если надо прервать работу, 
        /// false - продолжить
        /// </returns>
        public bool ProcessNaturalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
        {
            // Same steps as for a legal person, but creating and reading a natural person.
            ITransaction t = ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).StartTransaction();
            INaturalPerson lp = ((IESHome)ImporterResolve.Home).AddNaturalPerson(t);
            NaturalPersonUtil.ReadFromXml(xmlReader, lp);
            ProcessSubjectSetProperties(lp);
            ProcessSubjectSetBlocker(lp);
            read_count++;
            return CommitAddSubject_DoStop(lp, t, read_count, ref add_count);
        }

        /// <summary>
        /// Процесс чтения <seealso cref="ISubject"/> из xmlReader,
        /// очередного узла xml.
        /// </summary>
        /// <returns>true, если надо прервать работу, 
        /// false - продолжить
        /// </returns>
        protected bool ReadXmlReaderNode_ShouldStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
        {
            // Taken while the reader still sits on the element's start tag.
            line_num = xmlReader.LineNumber;
            line_pos = xmlReader.LinePosition;
            bool b = false;
            // Any other element name, such as the root, is ignored and does not stop the import.
            switch (xmlReader.Name)
            {
                case "LegalPerson":
                    b = ProcessLegalPerson_DoStop(xmlReader, ref read_count, ref add_count);
                    break;
                case "NaturalPerson":
                    b = ProcessNaturalPerson_DoStop(xmlReader, ref read_count, ref add_count);
                    break;
            }
            return b;
        }


        public void Do(XmlTextReader xmlReader, Stream BaseStream, ref int read_count, ref int add_count)
        {
            // Setting the resolver to null stops the reader from fetching external resources such
            // as DTDs.
            xmlReader.XmlResolver = null;
            ProcessProgress_Start(process_length, CreateStartMessage(process_length));
            // Every node is visited, but only element nodes are dispatched.
            while (xmlReader.Read())
            {
                if (xmlReader.NodeType == XmlNodeType.Element)
                {
                    if (ReadXmlReaderNode_ShouldStop(xmlReader, ref read_count, ref add_count))
                        break;
                    // With no stream the position is the reader's line number, matching a
                    // line-count total; otherwise it is the stream's byte position.
                    process_pos = (BaseStream == null) ? xmlReader.LineNumber : BaseStream.Position;
                }
            }
            // Called after a requested stop as well as after the end of input, so the read and
            // added counts are always reported.
            ProcessProgress_Finish(process_length, process_length, CreateFinishMessage(read_count, add_count));
        }

        /// <summary>
        /// вид функции - обработчика дубликатов <seealso cref="DuplicatedEconomicItemException"/>
        /// </summary>
        /// <param name="t">транзакция</param>
        /// <param name="de">исключение-дубликат</param>
        /// <param name="importer">текущий импортер</param>
        /// <returns>true - если прервать процесс импорта, false - или продолжить</returns>
        public delegate bool Delegate_ProcessDuplicatedSubjectException_DoStop(
            ITransaction t, DuplicatedEconomicItemException de, ImportFromXMLBase importer);

        /// <summary>
        /// Backing field; stays null until the property is first read.
        /// </summary>
        private Delegate_ProcessDuplicatedSubjectException_DoStop ProcessDuplicatedSubjectException_DoStop_impl = null;
        public Delegate_ProcessDuplicatedSubjectException_DoStop m_ProcessDuplicatedSubjectException_DoStop
        {
            get
            {
                // Lazily creates the strict default handler, so assigning null restores the
                // default on the next read.
                if (ProcessDuplicatedSubjectException_DoStop_impl == null)
                {
                    ProcessDuplicatedSubjectException_DoStop_impl = 
                        new Delegate_ProcessDuplicatedSubjectException_DoStop
                        (ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop);
                }
                return ProcessDuplicatedSubjectException_DoStop_impl;
            }
            set
            {
                ProcessDuplicatedSubjectException_DoStop_impl = value;
            }
        }

        /// <summary>
        /// Вариант обработки объекта - дубликата - строгий - процесс SafeRegisterConflict
        /// с дополнительной выдачей соответствующего сообщения о дубликате 
        /// и после регистрации конфликта - отмена транзакции
        /// </summary>
        /// <param name="t">транзакция</param>
        /// <param name="de">исключение-дубликат</param>
        /// <param name="importer">текущий импортер</param>
        /// <returns>true - если прервать процесс импорта, false - или продолжить</returns>
        public static bool ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop(
            ITransaction t, DuplicatedEconomicItemException de, ImportFromXMLBase importer)
        {
            // The message uses the exception's new item and the shared line, position and progress
            // fields of the importer.
            bool I_DoStop = importer.ProcessWarning_DoStop(
                importer.process_length, importer.process_pos
                , importer.CreateAlreadyExistsMessage((ISubject)de.m_NewItem, importer.line_num, importer.line_pos));
            // The conflict is registered and the transaction rolled back even when the warning
            // call asks to stop.
            importer.ImporterResolve.SafeRegisterConflict(de);
            t.Rollback();
            return I_DoStop;
        }

        /// <summary>
        /// Создание обработчика дубликатов, выполняющего слияние
        /// существующего и нового объекта с приоритетом новому
        /// </summary>
        /// <param name="resolver">решение слияния</param>
        public static Delegate_ProcessDuplicatedSubjectException_DoStop
            CreateProcessDuplicatedSubjectException_MergeBasedOnNew_DoStop(IResolver resolver)
        {
            // The returned handler always continues the import and does no rollback itself; the
            // merge runs in the same transaction t.
            return delegate(ITransaction t, DuplicatedEconomicItemException de, ImportFromXMLBase importer)
            {
                importer.ImporterResolve.SafeUpdateMergeBasedOnNewConflict(t, de, resolver);
                return false;
            };
        }


    }



    /// <summary>
    /// Imports subjects from XML text, which is held in m_FileName in place of a file name.
    /// </summary>
    public class ImporterFromXMLString : ImportFromXMLBase
    {

        public ImporterFromXMLString(IESHome home, string xmlstring)
            : base(home, xmlstring)
        {
        }

        /// <summary>
        /// Empty, so the note ends after the line and column and names no file.
        /// </summary>
        public override void AppendFileNameNote(StringBuilder txt)
        {
        }

        private class StartMessageBuilder : IMessageBuilder
        {
            private long m_Count;

            public StartMessageBuilder(long length)
            {
                m_Count = length;
            }

            public string MessageText
            {
                get
                {
                    // The count here is the line count computed by PseudoLength plus one.
                    return string.Format("Начинается чтение xml текста ({0} строк)", m_Count);
                }
            }
        }

        /// <summary>
        /// Подсчет количества символов LF - переходов на новую строку
        /// </summary>
        /// <param name="s">проверяемая строка</param>
        private int PseudoLength(string s)
        {
            // For example, "a\nb\nc" contains two LF characters and gives 2; Do adds 1, so
            // progress expects 3 lines.
            int length = 0;
            foreach (char c in s)
            {
                if (c == '\n')
                    length++;
            }
            return length;
        }

        protected override IMessageBuilder CreateStartMessage(long length)
        {
            return new StartMessageBuilder(length);
        }

        public override void Do()
        {
            StringReader reader = null;
            XmlTextReader xmlReader = null;
            int read_count = 0;
            int add_count = 0;
            try
            {
                // The line count doubles as the progress total because the null stream below makes
                // progress positions line numbers.
                process_length = PseudoLength(this.m_FileName) + 1;
                reader = new StringReader(m_FileName);
                xmlReader = new XmlTextReader(reader);
                xmlReader.XmlResolver = null;
                // A null stream tells the shared Do to measure progress in lines.
                Do(xmlReader, null, ref read_count, ref add_count );
            }
            catch (XmlException ex)
            {
                // Malformed XML is reported as an error and the finish message still carries the
                // counts reached so far; other exception types are not caught here.
                string s = string.Format("Ошибка в структуре xml-строки - {0}", ex.Message);
                ProcessProgress_Error(process_length, process_length, new StringMessageBuilder(s));
                ProcessProgress_Finish(process_length, process_length, CreateFinishMessage(read_count, add_count));
            }
            finally
            {
                // Null checks cover a failure before either reader was created; the XML reader is
                // closed before the string reader it wraps.
                if (xmlReader != null)
                {
                    xmlReader.Close();
                }
                if (reader != null)
                {
                    reader.Close();
                }
            }
        }
    }



}
