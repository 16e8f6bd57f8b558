/*
 * Runs an import as a long process that reports progress through message builders.
 * AbstractImporterBase keeps the conflict resolver and a conflict list and builds the start and
 * finish messages; the file and XML variants only store their source. ImporterFromEconomicItem
 * holds the actual loop: for each source item, a subclass's AddedItem prepares a transaction,
 * which is then committed, counted and reported. A DuplicatedEconomicItemException thrown by the
 * commit causes a rollback and is passed to the resolver as a conflict. The loop ends early when a
 * progress or warning callback returns true.
 */
using System;
using System.Collections;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

using System.Windows.Forms;

using System.Xml.Serialization;
using System.IO;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Конфликтные ситуации импорта
    /// </summary>
    public class DuplicatedEconomicItemException : Exception
    {
        /// <summary>
        /// Carries the incoming item and the existing item it clashes with, so the conflict
        /// resolver can handle the pair.
        /// </summary>
        public IEconomicItem m_NewItem { get; set; }
        public IEconomicItem m_OldItem { get; set; }
    }

    public abstract class AbstractImporterBase : OBVEVO.Common.CS.Common.LongProcess
    {
        public IImporterResolve ImporterResolve;
        public ArrayList m_Conflicts = null;
        public bool WriteImportSourceToNote = true;
        public string m_UseBlocker = string.Empty;
        public AbstractImporterBase(IImporterResolve importer_resolve)
            : base()
        {
            m_Conflicts = new ArrayList();
            ImporterResolve = importer_resolve;
        }

        public abstract override void Do();

        /// <summary>
        /// Reports the source size in bytes; subclasses override it to add a file name or to count
        /// objects instead.
        /// </summary>
        protected virtual OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
        {
            return new StartMessageBuilder(length);
        }
        protected OBVEVO.Common.CS.Common.IMessageBuilder CreateFinishMessage(int read_count, int add_count)
        {
            return new FinishMessageBuilder(read_count, add_count);
        }

        /// <summary>
        /// Because this class is private, it replaces the namespace-level StartMessageBuilder only
        /// inside this class, and derived classes that create a StartMessageBuilder get the
        /// namespace-level one.
        /// </summary>
        private class StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
        {
            private long _count;

            public StartMessageBuilder(long length)
            {
                _count = length;
            }

            public string MessageText
            {
                get
                {
                    return string.Format(@"Начинается чтение ({0} байт).", _count);
                }
            }
        }

        private class FinishMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
        {
            private int m_read_count;
            private int m_add_count;

            public FinishMessageBuilder(int read_count, int add_count)
            {
                this.m_read_count = read_count;
                m_add_count = add_count;
            }

            public string MessageText
            {
                get
                {
                    return string.Format("Прочитано {0} {1}, {2} добавлено, чтение закончено.", m_read_count, WordEnding.Objects.GetWordEnding(m_read_count), m_add_count);
                }
            }
        }

    }

    public abstract class AbstractImporterFromFileBase : AbstractImporterBase
    {
        protected string m_FileName;
        public bool WriteAbsolutePathForFile = true; // влияет на сообщение для статусной строки и лога

        public AbstractImporterFromFileBase(IImporterResolve importer_resolve, string fname)
            : base(importer_resolve)
        {
            m_FileName = fname;
        }

        public AbstractImporterFromFileBase(IImporterResolve importer_resolve, string fname,bool WriteAbsolutePathForFile)
            : base(importer_resolve)
        {
            m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }

        public abstract override void Do();

        protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
        {
            return new StartMessageBuilder(length, m_FileName, WriteAbsolutePathForFile);
        }

        private class StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
        {
            private long _count;
            private string _name;
            private bool AbsolutePath;
            public StartMessageBuilder(long count, string name,bool WriteAbsolutePathForFile)
            {
                _count = count;
                _name = name;
                AbsolutePath = WriteAbsolutePathForFile;
            }

            public string MessageText
            {
                get
                {
                    // With WriteAbsolutePathForFile false, only the last path segment is shown, so
                    // dir\in.csv appears as in.csv.
                    string s = AbsolutePath ? _name : System.IO.Path.GetFileName(_name);
                    return string.Format("Начинается чтение ({0} байт) из файла\r\n \"{1}\"", _count, s);
                }
            }
        }
    }


    public abstract class AbstractImporterFromXmlBase : AbstractImporterBase
    {
        protected string m_XmlString;

        public AbstractImporterFromXmlBase(IImporterResolve importer_resolve, string xmlstring)
            : base(importer_resolve)
        {
            m_XmlString = xmlstring;
        }

        public abstract override void Do();
    }

    /// <summary>
    /// Причалил старый метод семейства AbstractImporterBase - намерение большее описания 
    /// нового типа структур
    /// </summary>
    public abstract class ImporterFromEconomicItem : AbstractImporterBase
    {
        protected IEnumerable m_ImportSource;
        protected int m_Count;

        public ImporterFromEconomicItem(IImporterResolve importer_resolve, IEnumerable source, int count)
            : base(importer_resolve)
        {
            m_ImportSource = source;
            m_Count = count;
        }

        /// <summary>
        /// Returns true when the progress or warning callback asks to stop. add_count grows only
        /// after Commit returns, so a commit that throws is not counted.
        /// </summary>
        protected bool CommitAddItem_DoStop(string name_item, ITransaction t, int i, ref int add_count)
        {
            try
            {
                t.Commit();
                add_count++;
                IEnumerable warnings = t.Warnings;

                // A null Warnings collection gives a plain progress line, while any non-null
                // collection, even an empty one, switches to a warning message that lists each
                // entry.
                return warnings == null
                            ? ProcessProgress_DoStop(m_Count, i, CreateInfoMessage(name_item, i))
                            : ProcessWarning_DoStop(m_Count, i, CreateInfoMessage(name_item, i, warnings)); 
            }
            catch (DuplicatedEconomicItemException dupl_ex) // обрабатывается в последствии конфликтным алгоритмом
            {
                // The warning is reported before the rollback, and its stop decision is returned
                // only after the conflict is registered; exceptions of any other type pass through
                // uncaught.
                bool b = ProcessWarning_DoStop(m_Count, i, CreateInfoMessageAlreadyExists(name_item, i));
                t.Rollback();

                ImporterResolve.SafeRegisterConflict(dupl_ex);
                return b;
            }
        }

        public override void Do()
        {
            ProcessProgress_Start(m_Count, CreateStartMessage(m_Count));

            int read_count = 0;
            int add_count = 0;
            int i = 0;
            // i counts every source item but read_count counts only the items AddedItem returned,
            // so with five items where the second yields null, read_count ends at 4 while the last
            // message shows item 5.
            foreach (IEconomicItem source in m_ImportSource)
            {
                ITransaction t = null;
                string name_item = null;
                IEconomicItem added_item = AddedItem(source, out t, out name_item);
                if (added_item != null)
                {
                    read_count++;
                    if (CommitAddItem_DoStop(name_item, t, i, ref add_count))
                        return; // остановка мастера
                } // else : read_count не увеличивается
                i++; // только вычисление пп
            }
            // Total and current are both m_Count, so progress shows as complete even when some
            // items were skipped.
            ProcessProgress_Finish(m_Count, m_Count, CreateFinishMessage(read_count, add_count));
        }

        /// <summary>
        /// Counts objects to write rather than bytes, using the namespace-level builder because the
        /// base class's nested one is private.
        /// </summary>
        protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
        {
            return new StartMessageBuilder(length);
        }

        private OBVEVO.Common.CS.Common.IMessageBuilder CreateInfoMessage(string name_item, int i)
        {
            return new InfoMessageBuilder(name_item, i);
        }
        private OBVEVO.Common.CS.Common.IMessageBuilder CreateInfoMessage(string name_item, int i, IEnumerable warnings)
        {
            return new TransactionWarningsMessageBuilder(name_item, i, warnings);
        }
        private OBVEVO.Common.CS.Common.IMessageBuilder CreateInfoMessageAlreadyExists(string name_item, int i)
        {
            return new AlreadyExistsMessageBuilder(name_item, i);
        }

        /// <summary>
        /// Implementations return the item to add along with its transaction and display name, or
        /// null to skip the item without counting it as read.
        /// </summary>
        protected abstract IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name);
    }
}
