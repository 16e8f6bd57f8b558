/*
 * Imports legal persons from a semicolon-separated text file into a home, one transaction per data
 * line, and keeps duplicates as merge conflicts. ImporterFromCSV.Do discards the first line as a
 * header, splits each following line into three or four fields, fills a new legal person's names,
 * address and optional email, optionally writes a note with time, line and file, then commits. A
 * DuplicatedEconomicItemException from the commit is reported, handed to
 * SubjectsImporterResolve.SafeRegisterConflict and rolled back. Progress is measured in byte
 * positions of the underlying stream, and each progress or warning call may stop the import.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;

using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.DAL;

using GALRIRIX.Economic;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Реализация IImporterResolve для импорта данных субъектов
    /// </summary>
    public class SubjectsImporterResolve : IImporterResolve
    {
        /// <summary>
        /// Target home; the importers cast it to IHome for transactions and to IESHome for creating
        /// subjects.
        /// </summary>
        private IHomeBase m_Home;
        /// <summary>
        /// Conflict entries built by SafeRegisterConflict; starts empty and only grows.
        /// </summary>
        public System.Collections.ArrayList m_Conflicts;

        #region IImporterResolve Members

        public IHomeBase Home
        {
            get
            {
                return m_Home;
            }
            set
            {
                m_Home = value;
            }
        }

        #endregion

        public SubjectsImporterResolve(IHomeBase home)
        {
            this.m_Home = home;
            this.m_Conflicts = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Records a conflict only when the old and new items are of the same kind; its field list
        /// is the old item's visual merge fields followed by one CustomFieldSpecifier per custom
        /// field of the new item.
        /// </summary>
        public void SafeRegisterConflict(DuplicatedEconomicItemException de)
        {
            // If the public list has been set to null from outside, conflicts are silently not
            // recorded.
            if (m_Conflicts != null)
            {
                System.Type t = typeof(ILegalPerson);
                bool bNew = t.IsAssignableFrom(de.m_NewItem.Type);
                bool bOld = t.IsAssignableFrom(de.m_OldItem.Type);
                // True when both or neither implement ILegalPerson; for example an existing legal
                // person against a new natural person records nothing.
                if (bNew && bOld || !bNew && !bOld)
                {
                    GALRIRIX.Merger.IFieldSpecifier[] arr1 = SubjectUtil.m_NamesForMergeQuery_Visual((ISubject)de.m_OldItem);
                    ICustomFields custom_name_item = de.m_NewItem as ICustomFields;
                    if (custom_name_item != null)
                    {
                        GALRIRIX.Merger.IFieldSpecifier[] arr2 = new GALRIRIX.Merger.IFieldSpecifier[custom_name_item.CustomFields.Count];
                        for (int i = 0; i < custom_name_item.CustomFields.Count; i++)
                        {
                            arr2[i] = new CustomFieldSpecifier((custom_name_item.CustomFields[i] as ICustomField).Name);
                        }
                        // For example, 5 base specifiers and 2 custom fields: the array grows to 7
                        // and the loop starts at 7 - 2 = 5, copying arr2[0] and arr2[1] into slots
                        // 5 and 6.
                        System.Array.Resize(ref arr1, arr2.Length + arr1.Length);
                        int j = 0;
                        for (int i = arr1.Length - arr2.Length; i < arr1.Length; i++)
                        {
                            arr1[i] = arr2[j];
                            j++;
                        }

                    }
                    m_Conflicts.Add(new Conflict((ISubject)de.m_OldItem, (ISubject)de.m_NewItem, arr1));
                }
            }
        }

        /// <summary>
        /// Uses the same same-kind test; when it passes, the resolver merges the new item into the
        /// old one within transaction t, otherwise the call does nothing.
        /// </summary>
        public void SafeUpdateMergeBasedOnNewConflict
            (ITransaction t, DuplicatedEconomicItemException de, IResolver resolver)
        {
            System.Type t1 = typeof(ILegalPerson);
            bool bNew = t1.IsAssignableFrom(de.m_NewItem.Type);
            bool bOld = t1.IsAssignableFrom(de.m_OldItem.Type);
            if (bNew && bOld || !bNew && !bOld)
            {
                resolver.ResolveMerge(t, de.m_OldItem, de.m_NewItem);
            }

        }

    }


    /// <summary>
    /// Reads legal persons from a semicolon-separated file whose first line is a header.
    /// </summary>
    public class ImporterFromCSV : AbstractImporterFromFileBase
    {
        /// <summary>
        /// Static and shared by all instances; split uses only the semicolon.
        /// </summary>
        private static char[] array_SEPARATOR = new char[] { ';' };

        public ImporterFromCSV(IESHome home, string fname)
            : base(new SubjectsImporterResolve(home), fname)
        {
        }

        public ImporterFromCSV(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(new SubjectsImporterResolve(home), fname, WriteAbsolutePathForFile)
        {
        }

        #region Синтаксический сахар, генерящий аргументы вызова базового метода -> IMessageBuilder

        private IMessageBuilder CreateAlreadyExistsMessage(ISubject em, int line_num)
        {
            return new AlreadyExistsMessageBuilder(em, line_num);
        }

        private IMessageBuilder CreateTransactionWarningsMessage
            (ISubject em, int line_num, System.Collections.IEnumerable warnings)
        {
            return new TransactionWarningsMessageBuilder(em, line_num, warnings);
        }

        private IMessageBuilder CreateAddMessage(ISubject em, int line_num)
        {
            return new AddMessageBuilder(em, line_num);
        }

        #endregion

        public override void Do()
        {
            // The reader is opened before try, so a missing file throws before progress starts.
            StreamReader reader = new StreamReader(m_FileName, System.Text.Encoding.Default);
            Stream Stream = reader.BaseStream;
            // The byte length of the file is the progress total, and positions reported later are
            // byte offsets.
            long length = Stream.Length;
            try
            {
                ProcessProgress_Start(length, CreateStartMessage(length));
                // The first line is discarded as a header; for an empty file nothing is reported
                // after the start message.
                string buffer = reader.ReadLine();
                if (buffer != null)
                {
                    // Counts data lines from 1, not counting the header, for messages and the
                    // note.
                    int line_num = 1;
                    buffer = reader.ReadLine();
                    int read_count = 0;
                    int add_count = 0;
                    while (buffer != null)
                    {
                        // The base stream position runs ahead of the line just read because
                        // StreamReader reads in buffers, so progress advances in steps.
                        long line_pos = Stream.Position;
                        string[] args = buffer.Split(array_SEPARATOR);
                        // Lines with any other field count are reported as a warning and skipped;
                        // the import goes on unless the warning call asks to stop.
                        if (args.Length != 3 && args.Length != 4)
                        {
                            string s = string.Format("неправильный формат в строке {0}!", line_num);
                            if (ProcessWarning_DoStop(length, line_pos, new StringMessageBuilder(s)))
                                return;
                        }
                        else
                        {
                            // Each valid line gets its own transaction, and the new legal person
                            // belongs to it until commit or rollback.
                            ITransaction t = ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).StartTransaction();
                            ILegalPerson em = ((IESHome)ImporterResolve.Home).AddLegalPerson(t);
                            // Only the name field has its quotes removed; the other fields are
                            // stored as read.
                            string SName = CorrectTxtDelimiters(args[0]);
                            // short name
                            em.ShortName = SName;
                            // FullName
                            em.Name = SName;


                            // The legal address is filled when the subject implements
                            // IFullAddressed, otherwise its plain Address; both are used through
                            // IAddressWithoutProvince.
                            IFullAddressed fa_em = em as IFullAddressed;
                            OBVEVO.Common.CS.USettings.IAddressWithoutProvince address_em = 
                                (fa_em == null)
                                ?(OBVEVO.Common.CS.USettings.IAddressWithoutProvince)em.Address
                                :(OBVEVO.Common.CS.USettings.IAddressWithoutProvince)fa_em.LegalAddress;
                            address_em.ZipCode = args[1];
                            address_em.AddressLine = args[2];

                            // The fourth field, when present, is the email.
                            if (args.Length == 4)
                            {
                                em.Email = args[3];
                            }
                            string file_name = WriteAbsolutePathForFile ?
                                m_FileName
                                : Path.GetFileName(m_FileName);
                            // The note is replaced, not appended to, with the home's current time,
                            // the data line number and the file name shaped by
                            // WriteAbsolutePathForFile.
                            if (this.WriteImportSourceToNote)
                            {
                                em.Note = string.Format("{0} Импортировано из {1} строки файла\r\n \"{2}\""
                                                , ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).TimeProvider.Now
                                                , line_num, file_name);
                            }

                            // Counts every line that passed the field check, including lines later
                            // rejected as duplicates.
                            read_count++;
                            
                            try
                            {
                                // Commit can throw a duplicate exception, so add_count grows only
                                // after a commit succeeds.
                                t.Commit();
                                add_count++;
                                System.Collections.IEnumerable warnings = t.Warnings;
                                // A null warnings value gives a plain progress message; any
                                // non-null value gives a warning message listing the warnings.
                                if (warnings == null)
                                {
                                    if (ProcessProgress_DoStop(length, line_pos, CreateAddMessage(em, line_num)))
                                        return;
                                }
                                else 
                                {
                                    if (ProcessWarning_DoStop(length, line_pos, CreateTransactionWarningsMessage(em, line_num, warnings)))
                                        return;
                                }
                            }
                            catch (DuplicatedEconomicItemException de)
                            {
                                // The stop decision is taken first, but the conflict is still
                                // registered and the transaction rolled back before a requested
                                // stop returns.
                                bool stop = ProcessWarning_DoStop(length, line_pos, CreateAlreadyExistsMessage((ISubject)de.m_NewItem, line_num));
                                ImporterResolve.SafeRegisterConflict(de);
                                t.Rollback();
                                if (stop)
                                    return;
                            }
                        }
                        buffer = reader.ReadLine();
                        line_num++;
                    }
                    // Reports how many lines were read and how many were added; a stop earlier
                    // skips this call.
                    ProcessProgress_Finish(length, length, CreateFinishMessage(read_count, add_count));
                }
            }
            finally
            {
                // Runs on every exit, including early returns from inside the loop.
                reader.Close();
            }
        }

        /// <summary>
        /// Снятие обрамляющих двойных кавычек и замена
        /// удвоенных двойных кавычек на одинарные.
        /// </summary>
        private string CorrectTxtDelimiters(string S)
        {
            // For example, "A ""B"" Ltd" wrapped in outer quotes loses the outer pair, then each
            // doubled quote becomes one, giving A "B" Ltd.
            if (S.StartsWith("\"") && S.EndsWith("\""))
            {
                S = S.Remove(0, 1);
                S = S.Remove(S.Length - 1, 1);
            }
            S = S.Replace("\"\"", "\"");
            return S;
        }

        #region private class AddMessageBuilder : IMessageBuilder

        private class AddMessageBuilder : IMessageBuilder
        {
            protected ISubject m_Subject;
            protected int line_number;

            public AddMessageBuilder(ISubject em, int line_num)
            {
                m_Subject = em;
                line_number = line_num;
            }

            public virtual string MessageText
            {
                get
                {
                    // Line number, then the subject's list name in angle brackets.
                    return string.Format("{0}-я строка : <{1}>", line_number, SubjectUtil.NameForList(m_Subject));
                }
            }
        }

        #endregion private class AddMessageBuilder : IMessageBuilder


        #region private class TransactionWarningsMessageBuilder : AddMessageBuilder

        private class TransactionWarningsMessageBuilder : AddMessageBuilder
        {
            private System.Collections.IEnumerable m_warnings;

            public TransactionWarningsMessageBuilder(ISubject em, int line_num, System.Collections.IEnumerable warnings)
                : base(em, line_num)
            {
                m_warnings = warnings;
            }

            /// <summary>
            /// A header naming the line and subject, followed by each warning on its own indented
            /// line; each element is read as a string.
            /// </summary>
            public override string MessageText
            {
                get
                {
                    StringBuilder txt = new StringBuilder();
                    txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й строки <{1}>",
                        line_number, SubjectUtil.NameForList(m_Subject));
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

        #endregion private class TransactionWarningsMessageBuilder : AddMessageBuilder


        #region private class AlreadyExistsMessageBuilder : AddMessageBuilder

        private class AlreadyExistsMessageBuilder : AddMessageBuilder
        {
            public AlreadyExistsMessageBuilder(ISubject em, int line_num)
                : base(em, line_num)
            {
            }


            public override string MessageText
            {
                get
                {
                    string name = SubjectUtil.NameForList(m_Subject);
                    // Names the line and the subject from the exception's new item, since the
                    // duplicate was never added.
                    return string.Format("объект из {0}-й строки уже есть в базе (<{1}>)", line_number, name);
                }
            }
        }

        #endregion private class AlreadyExistsMessageBuilder : AddMessageBuilder
    }
}
