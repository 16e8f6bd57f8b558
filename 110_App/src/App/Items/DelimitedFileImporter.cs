/*
 * Imports person records into a document from delimited text files, XML files, XML strings and
 * existing record collections. For each input record an importer opens a session, creates a
 * legal-entity or natural-person record in it and fills the fields. It then runs the session and
 * reports one of three outcomes: success, a list of session errors, or a recovery failure.
 * Progress is measured as a current position against a file length, and in the file importers a
 * true result from a report call stops the run. The remaining types cut string fields to fixed
 * maxima and collect the captions of the fields they cut; there are also a status holder and an
 * exception type.
 */
namespace App.Items {
    using System;
    using System.Collections;
    using System.IO;
    using System.Text;
    using System.Xml;
    using App.Access;
    using App.Adapters2;
    using App.Binding;
    using App.Commit;
    using App.Core2;
    using App.Forms3;
    using App.Grid;
    using App.Import2;
    using App.Processing;
    using App.Resources;
    using App.Schema;
    using PersonalPropertyReports;
    using ITypeProvider = App.Import2.ITypeProvider;

    /// <summary>
    /// Клас завантаження даних з txt-файлу
    /// </summary>
    public class DelimitedFileImporter : PathProcessor
    {
        /// <summary>
        /// Only ';' separates fields; Unquote is applied afterwards, and only to the first field.
        /// </summary>
        private static char[] fieldSeparators = new char[] { ';' };

        /// <summary>
        /// Total byte length of the file, used as the progress maximum in every report.
        /// </summary>
        private long fileLength;
        /// <summary>
        /// Base stream position after the current line was read, passed as the progress value with
        /// each report. Because StreamReader reads ahead in blocks, this value advances in
        /// buffer-sized jumps rather than line by line.
        /// </summary>
        private long position;

        #region Конструкторы
        /// <param name="path">Шлях до файлу із даними</param>
        public DelimitedFileImporter(IDocument source, string path) : base((IAccessorSource)new ColumnMapping(source), path)
        {
        }

        /// <param name="path">Шлях до файлу із даними</param>
        public DelimitedFileImporter(IDocument source, string path, bool flag) : base((IAccessorSource)new ColumnMapping(source), path, flag)
        {
        }
        #endregion

        #region Методы
#pragma warning disable ARCSA0005
        /// <summary>
        /// Builds the success message for a data line; the variants below differ only in the text
        /// they produce.
        /// </summary>
        private INamedValue MakeLineMessage(IReportable2 target, int lineNumber)
#pragma warning restore ARCSA0005
        {
            return new LineMessage(target, lineNumber);
        }

        /// <summary>
        /// Wraps the session's error strings so they are listed under the line's heading when the
        /// message text is requested.
        /// </summary>
        private INamedValue MakeListMessage(IReportable2 target, int lineNumber, IEnumerable details)
        {
            return new ListLineMessage(target, lineNumber, details);
        }

        /// <summary>
        /// Used when running the session threw a RecoveryException; the target is the record taken
        /// from the exception, not necessarily the one built from the line.
        /// </summary>
        private INamedValue MakePlainMessage(IReportable2 target, int lineNumber)
        {
            return new PlainLineMessage(target, lineNumber);
        }

        /// <summary>
        /// Reads the file with Encoding.Default, skips the first line as a header and hands each
        /// following line to ProcessLine with a data line number starting at 1.
        /// </summary>
        public override void Execute()
        {
            System.IO.StreamReader s = new System.IO.StreamReader(path, Encoding.Default);
            Stream s_Stream = s.BaseStream;
            fileLength = s_Stream.Length;
            try
            {
                // Progress is opened with the file's byte length as its maximum before any line is
                // read.
                this.BeginProgress(fileLength, this.CreateNumberMessage(fileLength));
                // The first line is read and discarded as a header; an empty file skips the loop
                // and the closing EndProgress call.
                if (s.ReadLine() != null)
                {
                    int iLineNumber = 1;
                    int i = 0;
                    int iProcessedLineNumber = 0;
                    string sLine;
                    while ((sLine = s.ReadLine()) != null)
                    {
                        position = s_Stream.Position;
                        // A true result means a report asked to stop; the method returns at once
                        // without EndProgress, while finally still closes the reader.
                        if (this.ProcessLine(sLine, iLineNumber, ref i, ref iProcessedLineNumber))
                            return;
                        iLineNumber++;
                    }
                    // The final report passes both counters. For example, 10 data lines with 2
                    // malformed and 1 recovery failure give i = 8 and iProcessedLineNumber = 7.
                    this.EndProgress(fileLength, fileLength, base.CreatePairMessage(i, iProcessedLineNumber));
                }
            }
            finally
            {
                // Closing the StreamReader also closes its base stream, so s_Stream must not be
                // used after this.
                s.Close();
            }
        }
        #endregion

        /// <summary>
        /// Turns one data line into a record and saves it; returns true only when a report call
        /// asks the whole import to stop.
        /// </summary>
        private bool ProcessLine(string line, int lineNumber, ref int count, ref int processed)
        {
            string[] fields = line.Split(fieldSeparators);
            // A line must have three or four fields. For example, "A;B" (2 fields) or "A;B;C;D;E"
            // (5 fields) is reported as an error with its line number, and no record is created or
            // counted.
            if (fields.Length != 3 && fields.Length != 4)
            {
                string text = string.Format(StringTable.GetString24391(), lineNumber);
                if (this.ReportError(fileLength, position, new ErrorRecord(text)))
                    return true;
            }
            else
            {
                // Each line gets its own session; the record is created inside it, and SaveRecord
                // later runs that same session and resets it on failure.
                INode session = ((IItemProvider)Context.GetSource()).CreateSession();
                ILegalEntity record = ((IDocument)(object)Context.GetSource()).CreateDocument(session);
                // The first field, with its enclosing marks removed, is written both to City and
                // to Street; fields 1 and 2 and the optional field 3 are stored exactly as read.
                string code = this.Unquote(fields[0]);
                record.City(code);
                ((IAddressBook)record).Street(code);

                // Name fields come from the record itself when it implements INameFieldsOwner;
                // otherwise the record's payload section is cast to INameFields, which throws
                // InvalidCastException if the section does not implement it.
                INameFieldsOwner owner = record as INameFieldsOwner;
                INameFields names;
                if (owner == null)
                    names = (INameFields)((IPayloadSource)record).GetSection();
                else
                    names = (INameFields)owner.NameFields();
                names.Code(fields[1]);
                names.Title(fields[2]);
                // A fourth field, when present, becomes the record's reference; with three fields
                // the reference is left as created.
                if (fields.Length == 4)
                    record.SetReference(fields[3]);

                // KeepFullPath chooses between the full path and only its file-name part for the
                // name annotation below.
                string sourceName = (KeepFullPath ? path : System.IO.Path.GetFileName(path));
                // When IsEnabled is set, Name4 receives a formatted text built from the context
                // name, the data line number and that source name.
                if (IsEnabled)
                    ((INameHolder)record).Name4(string.Format(StringTable.GetString24392(), ((IItemProvider)Context.GetSource()).GetContext().GetName(), lineNumber, sourceName));

                // count rises for every well-formed line before saving, so lines that later fail
                // in SaveRecord are counted here but not in processed.
                ++count;
                if (this.SaveRecord((IReportable2)record, session, lineNumber, ref processed))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Runs the line's session and reports the outcome; processed rises only when Run returns
        /// without throwing.
        /// </summary>
        private bool SaveRecord(IReportable2 target, INode session, int lineNumber, ref int processed)
        {
            try
            {
                session.Run();
                ++processed;
                // A null child list means success; any non-null list, even an empty one, is
                // reported as an error listing its entries.
                IEnumerable errors = session.GetChildren();
                if (errors == null)
                    return base.ReportSuccess(fileLength, position, this.MakeLineMessage(target, lineNumber));
                else
                    return this.ReportError(fileLength, position, this.MakeListMessage(target, lineNumber, errors));
            }
            catch (RecoveryException ex)
            {
                // The failure is reported with the record the exception names, then
                // Context.Rollback and session.Reset undo the work. The report's stop flag is
                // returned only after this cleanup, so even a stop request leaves the session
                // reset.
                bool result = this.ReportError(fileLength, position, this.MakePlainMessage((IReportable2)(object)ex.GetPrimary(), lineNumber));
                Context.Rollback(ex);
                session.Reset();
                return result;
            }
        }

        /// <summary>
        /// Strips the enclosing mark from each end only when both ends carry it, then turns every
        /// escaped mark into a plain mark; a value marked on one side only keeps that mark. Each
        /// Remove call drops exactly one character.
        /// </summary>
        private string Unquote(string value)
        {
            if (value.StartsWith(StringTable.EnclosingMark()) && value.EndsWith(StringTable.EnclosingMark()))
            {
                value = value.Remove(0, 1);
                value = value.Remove(value.Length - 1, 1);
            }
            // The replacement runs after stripping, so escaped marks inside the value become plain
            // marks but cannot cause the outer ones to be stripped.
            value = value.Replace(StringTable.EscapedMark(), StringTable.EnclosingMark());
            return value;
        }

        /// <summary>
        /// Success message showing the line number and a trimmed display of the record from
        /// PartyDispatcher.FormatPartyTrimmed; subclasses keep target and lineNumber and change
        /// only the format.
        /// </summary>
        private class LineMessage : INamedValue
        {
            protected IReportable2 target;
            protected int lineNumber;

            public LineMessage(IReportable2 target, int lineNumber)
            {
                this.target = target;
                this.lineNumber = lineNumber;
            }

            public virtual string GetName()
            {
                return string.Format(StringTable.GetString24431(), this.lineNumber, PartyDispatcher.FormatPartyTrimmed(this.target));
            }
        }

        /// <summary>
        /// Error message: a heading with the line and record, followed by one entry per session
        /// error.
        /// </summary>
        private class ListLineMessage : LineMessage
        {
            private IEnumerable details;

            public ListLineMessage(IReportable2 target, int lineNumber, IEnumerable details) : base(target, lineNumber)
            {
                this.details = details;
            }

            public override string GetName()
            {
                StringBuilder B = new StringBuilder();
                B.AppendFormat(StringTable.GetString24442(), this.lineNumber, PartyDispatcher.FormatPartyTrimmed(this.target));

                // Each entry is preceded by a StringTable separator and list prefix; the foreach
                // casts every detail to string, so a non-string entry throws InvalidCastException.
                foreach (string a in this.details)
                {
                    B.Append(StringTable.CachedString745());
                    B.Append(StringTable.ListItemPrefix());
                    B.Append(a);
                }

                return B.ToString();
            }
        }

        /// <summary>
        /// Format used for a recovery failure, again built from the line number and the trimmed
        /// record display.
        /// </summary>
        private class PlainLineMessage : LineMessage
        {
            public PlainLineMessage(IReportable2 target, int lineNumber) : base(target, lineNumber)
            {
            }

            public override string GetName()
            {
                string text = PartyDispatcher.FormatPartyTrimmed(this.target);
                return string.Format(StringTable.GetString24443(), this.lineNumber, text);
            }
        }
    }

    /// <summary>
    /// Imports records from an already loaded collection instead of a file, converting each item
    /// into a new record of the target document.
    /// </summary>
    public class ListImporter : CollectionProcessor
    {
        #region Конструкторы 
        public ListImporter(IDocument source, IList items): this(source, (IEnumerable)items, items.Count)
        {
        }

        /// <summary>
        /// The count is passed separately so the base processor knows the total; this overload
        /// calls GetRecords twice, once for the items and once for their count.
        /// </summary>
        public ListImporter(IDocument source, IDocument other) : this(source, (IEnumerable)other.GetRecords(), other.GetRecords().Count)
        {
        }

        public ListImporter(IDocument source, IEnumerable items, int count) : base(new ColumnMapping(source), items, count)
        {
        } 
        #endregion

        /// <summary>
        /// Copies one source item into a new record inside a new session, then releases the source
        /// item. item.GetErrorCount() is used as a Type. If ILegalEntity is assignable from it, the
        /// item is copied as a legal entity via CreateDocument. Otherwise it is cast to
        /// INaturalPerson and copied via CreateCreditNote.
        /// </summary>
        protected override ITypeProvider Resolve(ITypeProvider item, out INode session, out string name)
        {
            ITypeProvider result;
            if (typeof(ILegalEntity).IsAssignableFrom(item.GetErrorCount()))
            {
                ILegalEntity sourceEntity = (ILegalEntity)(object)item;
                session = ((IItemProvider)Context.GetSource()).CreateSession();
                ILegalEntity targetEntity = ((IDocument)(object)Context.GetSource()).CreateDocument(session);
                LegalPersonSerializer.CopyLegalPerson(sourceEntity, targetEntity);
                // The source is released only after the copy has read from it.
                Context.GetSource().Release(sourceEntity);
                result = targetEntity;
            }
            else
            {
                INaturalPerson sourcePerson = (INaturalPerson)(object)item;
                session = ((IItemProvider)Context.GetSource()).CreateSession();
                INaturalPerson targetPerson = ((IDocument)(object)Context.GetSource()).CreateCreditNote(session);
                NaturalPersonSerializer.CopyNaturalPerson(sourcePerson, targetPerson);
                Context.GetSource().Release(sourcePerson);
                result = targetPerson;
            }
            // name is the trimmed display of the new record; it is returned through the out
            // parameter together with the session.
            name = PartyDispatcher.FormatPartyTrimmed((IReportable2)(object)result);
            return result;
        }
    }

    /// <summary>
    /// Абстрактный класс загрузки данных в формате XML
    /// </summary>
    public abstract class FileImporterBase : PathProcessor
    {
        #region Поля
        /// <summary>
        /// Progress maximum: the byte length for files, or a line count for the string importer.
        /// </summary>
        protected long fileLength;

        /// <summary>
        /// Progress value for reports. It holds the stream position after the last handled element,
        /// or the reader's line number when no stream is given. It is updated only after each
        /// element, so reports for the current element use the position reached after the previous
        /// one.
        /// </summary>
        protected long lineStart;

        /// <summary>
        /// номер строки в файле-обменнике, в которой распознается проблема
        /// </summary>
        protected int lineNumber;

        /// <summary>
        /// номер столбца, согласно сообщению XML-анализатора
        /// </summary>
        protected int columnNumber;

        /// <summary>
        /// Strategy for a RecoveryException thrown in HandleRecord; GetErrorHandler creates the
        /// default one lazily when none has been set.
        /// </summary>
        private ErrorHandler errorHandler;
        #endregion

        /// <summary>
        /// Subclasses open the source, set fileLength, call ReadDocument and handle XML parse
        /// errors themselves.
        /// </summary>
        public abstract override void Execute();

        public FileImporterBase(IDocument source, string path) : base((IAccessorSource)new ColumnMapping(source), path)
        {
        }

        public FileImporterBase(IDocument source, string path, bool flag) : base((IAccessorSource)new ColumnMapping(source), path, flag)
        {
        }

        #region Методы
        public INamedValue MakeLineMessage(IReportable2 target, int line, int column)
        {
            return new NumberedLineMessage(target, line, column);
        }

        public INamedValue MakeListMessage(IReportable2 target, int line, int column, IEnumerable details)
        {
            return new NumberedListMessage(target, line, column, details);
        }

        /// <summary>
        /// The unflagged and flagged variants differ only in the last format argument; the default
        /// handler uses the unflagged one and the mapper-based handler uses the flagged one.
        /// </summary>
        public INamedValue MakeUnflaggedMessage(IReportable2 target, int line, int column)
        {
            return new NumberedFlaggedMessage(target, line, column, false);
        }

        public INamedValue MakeFlaggedMessage(IReportable2 target, int line, int column)
        {
            return new NumberedFlaggedMessage(target, line, column, true);
        }

        /// <summary>
        /// Runs the record's session and reports at lineStart; the message takes its line and
        /// column from the lineNumber and columnNumber fields set by DispatchElement.
        /// </summary>
        public bool HandleRecord(IReportable2 target, INode session, int line, ref int processed)
        {
            try
            {
                session.Run();
            }
            catch (RecoveryException ex)
            {
                // On RecoveryException the handler reports, cleans up and returns the stop flag;
                // processed is not increased for that record.
                return this.GetErrorHandler()(session, ex, this);
            }
            processed++;
            IEnumerable errors = session.GetChildren();
            // As in the text importer, a null error list is success and any non-null list is
            // reported as an error.
            if (errors != null)
                return this.ReportError(fileLength, lineStart, this.MakeListMessage(target, lineNumber, columnNumber, errors));
            return this.ReportSuccess(fileLength, lineStart, this.MakeLineMessage(target, lineNumber, columnNumber));
        }

        /// <summary>
        /// Appends a prefix, the full path or only the file name depending on KeepFullPath, and a
        /// closing mark; XmlStringImporter overrides this to add nothing because its path holds XML
        /// text.
        /// </summary>
        public virtual void AppendSourceName(StringBuilder builder)
        {
            builder.Append(StringTable.GetString24393());
            builder.Append(KeepFullPath ? path : System.IO.Path.GetFileName(path));
            builder.Append(StringTable.EnclosingMark());
        }

        /// <summary>
        /// When IsEnabled is set, builds Name4 from the existing Name3 plus a separator (only if
        /// Name3 is non-empty), then the context name, column, line and source name, joined by
        /// StringTable separators. With an empty Name3 the text starts directly with the context
        /// name.
        /// </summary>
        private void AnnotateSource(IReportable2 target)
        {
            if (IsEnabled)
            {
                StringBuilder builder = new StringBuilder();
                if (!string.IsNullOrEmpty(target.Name3()))
                {
                    builder.Append(target.Name3());
                    builder.Append(StringTable.GetString24394());
                }
                builder.Append((object)((IItemProvider)Context.GetSource()).GetContext().GetName());
                builder.Append(StringTable.GetString24395());
                builder.Append(columnNumber);
                builder.Append(StringTable.GetString24396());
                builder.Append(lineNumber);
                builder.Append(StringTable.GetString24397());
                this.AppendSourceName(builder);
                ((INameHolder)target).Name4(builder.ToString());
            }
        }

        /// <summary>
        /// Sets the processor's Title on the record only when Title is non-empty and the record
        /// implements ITitleHolder; otherwise the record is left as read.
        /// </summary>
        private void ApplyTitle(IReportable2 target)
        {
            if (!string.IsNullOrEmpty(Title))
            {
                ITitleHolder holder = target as ITitleHolder;
                if (holder != null)
                    holder.Title(Title);
            }
        }

        /// <summary>
        /// Reads a legal-entity element into a new record in a new session and annotates it. It
        /// then increments count before HandleRecord, so count includes records whose save later
        /// fails.
        /// </summary>
        public bool ReadRecordElement(XmlTextReader reader, ref int count, ref int processed)
        {
            INode session = ((IItemProvider)Context.GetSource()).CreateSession();
            ILegalEntity record = ((IDocument)(object)Context.GetSource()).CreateDocument(session);
            LegalPersonSerializer.ReadLegalPerson(reader, record);
            this.AnnotateSource((IReportable2)record);
            this.ApplyTitle((IReportable2)record);
            count++;
            return this.HandleRecord((IReportable2)record, session, count, ref processed);
        }

        /// <summary>
        /// Same sequence for a natural-person element, with CreateCreditNote making the record.
        /// </summary>
        public bool ReadFieldElement(XmlTextReader reader, ref int count, ref int processed)
        {
            INode session = ((IItemProvider)Context.GetSource()).CreateSession();
            INaturalPerson record = ((IDocument)(object)Context.GetSource()).CreateCreditNote(session);
            NaturalPersonSerializer.ReadNaturalPerson(reader, record);
            this.AnnotateSource((IReportable2)record);
            this.ApplyTitle((IReportable2)record);
            count++;
            return this.HandleRecord((IReportable2)record, session, count, ref processed);
        }

        /// <summary>
        /// Line and column are captured before the serializer reads the element, because reading
        /// advances the reader; these positions go into the name annotation and every message for
        /// this record. Elements with other names return false and are neither counted nor
        /// reported.
        /// </summary>
        protected bool DispatchElement(XmlTextReader reader, ref int count, ref int processed)
        {
            lineNumber = reader.LineNumber;
            columnNumber = reader.LinePosition;
            bool result = false;
            string name = reader.Name;
            if (name == StringTable.LegalEntityElement())
                result = this.ReadRecordElement(reader, ref count, ref processed);
            else if (name == StringTable.NaturalPersonElement())
                result = this.ReadFieldElement(reader, ref count, ref processed);
            return result;
        }

        /// <summary>
        /// Walks every node, creating records only for elements whose name matches one of the two
        /// record names. A true dispatch result breaks the loop and EndProgress still runs with the
        /// counters. An XmlException leaves this method before EndProgress and is handled by the
        /// caller.
        /// </summary>
        public void ReadDocument(XmlTextReader reader, Stream stream, ref int count, ref int processed)
        {
            this.BeginProgress(fileLength, ((ProcessorBase)this).CreateNumberMessage(fileLength));
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    if (this.DispatchElement(reader, ref count, ref processed))
                        break;
                    // With a stream this is a byte offset comparable to the file length; without
                    // one it is a line number, matching the line-based fileLength of
                    // XmlStringImporter.
                    lineStart = stream == null ? reader.LineNumber : stream.Position;
                }
            }
            this.EndProgress(fileLength, fileLength, this.CreatePairMessage(count, processed));
        }

        /// <summary>
        /// A replacement handler applies to every later RecoveryException in this importer;
        /// CreateErrorHandler builds a mapper-based one for this purpose.
        /// </summary>
        public void SetErrorHandler(ErrorHandler handler)
        {
            this.errorHandler = handler;
        }

        public ErrorHandler GetErrorHandler()
        {
            if (this.errorHandler == null)
            {
                this.errorHandler = new ErrorHandler(FileImporterBase.HandleError);
            }
            return this.errorHandler;
        }

        /// <summary>
        /// Default recovery: reports an unflagged message naming the exception's primary record at
        /// the current element, rolls the context back, resets the session and returns the report's
        /// stop flag.
        /// </summary>
        public static bool HandleError(INode session, RecoveryException error, FileImporterBase importer)
        {
            bool result = importer.ReportError(importer.fileLength, importer.lineStart, importer.MakeUnflaggedMessage((IReportable2)(object)error.GetPrimary(), importer.lineNumber, importer.columnNumber));
            importer.Context.Rollback(error);
            session.Reset();
            return result;
        }

        /// <summary>
        /// Binds a mapper into an adapter, so the handler keeps the delegate signature while
        /// rollback also receives the session and mapper.
        /// </summary>
        public static ErrorHandler CreateErrorHandler(IRecordMapper mapper)
        {
            return new ErrorHandler(new ErrorHandlerAdapter(mapper).Invoke2);
        }
        #endregion

        #region Сообщения
        /// <summary>
        /// Success message with column, line and trimmed record display; the format receives the
        /// column before the line.
        /// </summary>
        public class NumberedLineMessage : INamedValue
        {
            protected IReportable2 target;
            protected int lineNumber;
            protected int columnNumber;

            #region Конструкторы
            public NumberedLineMessage(IReportable2 target, int lineNumber, int columnNumber)
            {
                this.target = target;
                this.lineNumber = lineNumber;
                this.columnNumber = columnNumber;
            }
            #endregion

            public virtual string GetName()
            {
                return string.Format(StringTable.GetString24432(), this.columnNumber, this.lineNumber, PartyDispatcher.FormatPartyTrimmed(this.target));
            }
        }

        /// <summary>
        /// Error-list message: a heading with column and line, then each session error as its own
        /// entry, cast to string by the foreach.
        /// </summary>
        public class NumberedListMessage : NumberedLineMessage
        {
            private IEnumerable details;

            #region Конструкторы
            public NumberedListMessage(IReportable2 target, int lineNumber, int columnNumber, IEnumerable details) : base(target, lineNumber, columnNumber)
            {
                this.details = details;
            }
            #endregion

            public override string GetName()
            {
                StringBuilder B = new StringBuilder();
                B.AppendFormat(StringTable.GetString24444(), this.columnNumber, this.lineNumber, PartyDispatcher.FormatPartyTrimmed(this.target));

                foreach (string a in this.details)
                {
                    B.Append(StringTable.CachedString745());
                    B.Append(StringTable.ListItemPrefix());
                    B.Append(a);
                }

                return B.ToString();
            }
        }

        /// <summary>
        /// Recovery message; flagged selects which StringTable text is passed as the fourth format
        /// argument.
        /// </summary>
        public class NumberedFlaggedMessage : NumberedLineMessage
        {
            private bool flagged;

            #region Конструкторы
            public NumberedFlaggedMessage(IReportable2 target, int lineNumber, int columnNumber, bool flagged) : base(target, lineNumber, columnNumber)
            {
                this.flagged = flagged;
            }
            #endregion

            public override string GetName()
            {
                string B = PartyDispatcher.FormatPartyTrimmed(this.target);
                return string.Format(StringTable.GetString24445(),
                    this.columnNumber, this.lineNumber, B, !this.flagged ? StringTable.UnflaggedText() : StringTable.GetString24446());
            }
        } 
        #endregion

        /// <summary>
        /// Holds the mapper for a handler created by CreateErrorHandler.
        /// </summary>
        private class ErrorHandlerAdapter
        {
            private IRecordMapper mapper;

            internal ErrorHandlerAdapter(IRecordMapper mapper)
            {
                this.mapper = mapper;
            }

            /// <summary>
            /// Reports a flagged message, rolls back through the overload that takes the session
            /// and mapper, then runs the session again; unlike HandleError it does not reset the
            /// session.
            /// </summary>
            public bool Invoke2(INode session, RecoveryException error, FileImporterBase importer)
            {
                bool result = importer.ReportError(importer.fileLength, importer.lineStart, importer.MakeFlaggedMessage((IReportable2)(object)error.GetPrimary(), importer.lineNumber, importer.columnNumber));
                importer.Context.Rollback(session, error, this.mapper);
                session.Run();
                return result;
            }
        }

        /// <summary>
        /// Returns true when the import should stop; receives the failing session, the exception
        /// and the importer whose position fields place the message.
        /// </summary>
        public delegate bool ErrorHandler(INode session, RecoveryException error, FileImporterBase importer);
    }
}
namespace AddressSheets
{
    using System.IO;
    using System.Text;
    using System.Xml;
    using App.Adapters2;
    using App.Core2;
    using App.Items;
    using App.Resources;
    using App.Schema;

    /// <summary>
    /// Клас завантаження даних з XML файла
    /// </summary>
    public class XmlFileImporter : FileImporterBase
    {
        public XmlFileImporter(IDocument source, string path) : base(source, path)
        {
        }

        public XmlFileImporter(IDocument source, string path, bool flag) : base(source, path, flag)
        {
        }

        /// <summary>
        /// Opens the file with Encoding.Default and reads it with an XmlTextReader whose
        /// XmlResolver is null, so external DTDs and entities are not fetched. fileLength is set to
        /// the byte length before ReadDocument runs.
        /// </summary>
        public override void Execute()
        {
            System.IO.StreamReader C = null;
            XmlTextReader B = null;
            Stream a = null;
            // d and e are the record and processed counters; they are passed by ref so the values
            // reached before a parse error are still available for the failure report.
            int d = 0;
            int e = 0;
            try
            {
                C = new System.IO.StreamReader(path, Encoding.Default);
                B = new XmlTextReader(C);
                B.XmlResolver = null;
                a = C.BaseStream;
                fileLength = a.Length;
                this.ReadDocument(B, a, ref d, ref e);
            }
            catch (XmlException ks_XmlException)
            {
                // A malformed document is reported once as a failure at full progress, followed by
                // EndProgress with the partial counts.
                string f = string.Format(StringTable.GetString24434(), ks_XmlException.Message);
                this.ReportFailure(fileLength, fileLength, new ErrorRecord(f));
                this.EndProgress(fileLength, fileLength, this.CreatePairMessage(d, e));
            }
            finally
            {
                // The XML reader is closed before the StreamReader; the null checks cover a
                // constructor failure that left either one unset.
                if (B != null)
                {
                    B.Close();
                }
                if (C != null)
                {
                    C.Close();
                }
            }
        }
    }

    /// <summary>
    /// Клас завантаження даних з XML-тексту
    /// </summary>
    public class XmlStringImporter : FileImporterBase
    {
        #region Конструкторы
        /// <summary>
        /// The text is passed where the base class expects a path, so path holds the XML itself for
        /// the rest of the class.
        /// </summary>
        public XmlStringImporter(IDocument source, string text) : base(source, text)
        {
        } 
        #endregion

        public override void AppendSourceName(StringBuilder builder)
        {
        }

        /// <summary>
        /// Counts '\n' characters only; for example "a\nb\n" gives 2, and a lone '\r' is not
        /// counted.
        /// </summary>
        private int CountLines(string text)
        {
            int B = 0;
            string str = text;
            int i = 0;
            while (i < str.Length)
            {
                char chr = str[i];
                if ('\n' == chr)
                {
                    B++;
                }

                i++;
            }
            return B;
        }

        /// <summary>
        /// The starting progress message formats a line count through OffsetMessage instead of the
        /// base number message.
        /// </summary>
        protected override INamedValue CreateNumberMessage(long offset)
        {
            return new OffsetMessage(offset);
        }

        public override void Execute()
        {
            System.IO.StringReader B = null;
            XmlTextReader C = null;
            int A_2 = 0;
            int a = 0;
            try
            {
                // fileLength is the line count plus one; for example "<a>\n</a>" has one '\n' and
                // gives 2, matching the reader's 1-based line numbers used as lineStart.
                this.fileLength = this.CountLines(path) + 1;
                B = new System.IO.StringReader(path);
                C = new XmlTextReader(B);
                C.XmlResolver = null;
                // No stream is passed, so ReadDocument measures progress in line numbers.
                this.ReadDocument(C, null, ref A_2, ref a);
            }
            catch (XmlException ks_XmlException)
            {
                // Parse errors are reported the same way as for files, with a separate StringTable
                // format.
                string B_2 = string.Format(StringTable.GetString24433(), ks_XmlException.Message);
                this.ReportFailure(this.fileLength, this.fileLength, new ErrorRecord(B_2));
                this.EndProgress(this.fileLength, this.fileLength, this.CreatePairMessage(A_2, a));
            }
            finally
            {
                if (C != null)
                {
                    C.Close();
                }
                if (B != null)
                {
                    B.Close();
                }
            }
        }

        /// <summary>
        /// Formats the starting progress value with a StringTable format.
        /// </summary>
        private class OffsetMessage : INamedValue
        {
            private long offset;

            #region Конструкторы
            public OffsetMessage(long offset)
            {
                this.offset = offset;
            }
            #endregion

            public string GetName()
            {
                return string.Format(StringTable.GetString24447(), this.offset);
            }
        }
    }
}
namespace App.Forms3
{
    using System.Collections;
    using App.Access;
    using App.Adapters2;
    using App.Binding;
    using App.Grid;
    using App.Import2;
    using App.Resources;
    using Contracts.Mapping;

    /// <summary>
    /// Cuts each list item's HelpText to maxLength (255), recording the item's DisplayText as the
    /// caption when a cut happens.
    /// </summary>
    public class NameLimiter : FieldTruncator
    {
        public int maxLength = 255;

        public NameLimiter()
        {
        }

        public void Apply(IListProvider items, ref ArrayList errors)
        {
            // The result of GetProcessedCount is enumerated as the items, and the foreach casts
            // each one to IDisplayTextProvider.
            foreach (IDisplayTextProvider item in items.GetProcessedCount())
            {
                item.HelpText(Truncate(item.HelpText(), item.DisplayText(), this.maxLength, ref errors));
            }
        }
    }
    
    /// <summary>
    /// Limits for four fields of party info; ApplyMaxLengths pushes the same limits to an editor's
    /// text boxes, so typed input and imported data share the same maxima.
    /// </summary>
    public class DetailLimiter : FieldTruncator
    {
        public int primaryLimit = 250;
        public int secondaryLimit = 60;
        public int tertiaryLimit = 250;
        public int quaternaryLimit = 6;

        public DetailLimiter()
        {
        }

        /// <summary>
        /// Each field is cut in turn and errors collects the caption of every field over its limit.
        /// For example, a 70-character category with the limit 60 becomes 60 characters and adds
        /// the category caption; null fields become empty strings.
        /// </summary>
        public void Apply(IPartyInfo info, ref ArrayList errors)
        {
            ((INameFields)info).Title(Truncate(((INameFields)info).Title(), StringTable.TitleCaption(), this.primaryLimit, ref errors));
            ((INameFields)info).Category(Truncate(((INameFields)info).Category(), StringTable.CategoryCaption(), this.secondaryLimit, ref errors));
            ((IContentLink)info).Content(Truncate(((IContentLink)info).Content(), StringTable.ContentCaption(), this.tertiaryLimit, ref errors));
            ((INameFields)info).Code(Truncate(((INameFields)info).Code(), StringTable.CodeCaption(), this.quaternaryLimit, ref errors));
        }

        public void ApplyMaxLengths(DetailEditor editor)
        {
            editor.contentBox.MaxLength = this.tertiaryLimit;
            editor.categoryBox.MaxLength = this.secondaryLimit;
            editor.titleBox.MaxLength = this.primaryLimit;
            editor.codeBox.MaxLength = this.quaternaryLimit;
        }
    }
    
    /// <summary>
    /// Legal-entity limits: street 250 (titleLimit), city 200 (valueLimit), postcode 250
    /// (noteLimit).
    /// </summary>
    public class EntryLimiter : FieldTruncator
    {
        public int titleLimit = 250;
        public int valueLimit = 200;
        public int noteLimit = 250;

        public EntryLimiter()
        {
        }

        public void Apply(ILegalEntity entity, ref ArrayList errors)
        {
            ((IAddressBook)entity).Street(Truncate(entity.Street(), StringTable.StreetCaption(), this.titleLimit, ref errors));
            entity.City(Truncate(entity.City(), StringTable.CityCaption(), this.valueLimit, ref errors));
            entity.Postcode(Truncate(entity.Postcode(), StringTable.PostcodeCaption(), this.noteLimit, ref errors));
        }
    }
    
    /// <summary>
    /// Natural-person contact limits, each 100: fax uses summaryLimit, email keyLimit and phone
    /// labelLimit.
    /// </summary>
    public class ItemLimiter : FieldTruncator
    {
        public int keyLimit = 100;
        public int labelLimit = 100;
        public int summaryLimit = 100;

        public ItemLimiter()
        {
        }

        public void Apply(INaturalPerson person, ref ArrayList errors)
        {
            ((IContactDetails)person).Fax(Truncate(person.Fax(), StringTable.FaxCaption(), this.summaryLimit, ref errors));
            ((IContactDetails)person).Email(Truncate(person.Email(), StringTable.EmailCaption(), this.keyLimit, ref errors));
            ((IContactDetails)person).Phone(Truncate(person.Phone(), StringTable.PhoneCaption(), this.labelLimit, ref errors));
        }
    }
}
namespace App.Access
{
    /// <summary>
    /// Base class for all limiters, providing the shared cutting rule.
    /// </summary>
    public class FieldTruncator
    {
        /// <summary>
        /// Returns string.Empty for null and the value unchanged when it is within maxLength.
        /// Otherwise it adds the caption to errors, creating the list on first use, and keeps the
        /// first maxLength characters. For example, "ABCDEFGH" with limit 6 returns "ABCDEF";
        /// cutting two fields that share a caption adds that caption twice.
        /// </summary>
        protected static string Truncate(string value, string caption, int maxLength, ref System.Collections.ArrayList errors)
        {
            if (value == null)
            {
                return string.Empty;
            }
            if (value.Length <= maxLength)
            {
                return value;
            }
            if (errors == null)
            {
                errors = new System.Collections.ArrayList();
            }
            errors.Add(caption);
            return value.Remove(maxLength, value.Length - maxLength);
        }
    }

    /// <summary>
    /// Shared defaults read by limiter field initializers; those initializers copy the value when a
    /// limiter is constructed, so changing these static fields affects only limiters created
    /// afterwards.
    /// </summary>
    public class DefaultLimits
    {
        public static int LargeLimit = 250;

        public static int WideLimit = 250;

        public static int MaxLimit = 250;

        public static int ShortLimit = 25;

        public static int MediumLimit = 25;
        public static int SmallLimit = 25;
    }

    /// <summary>
    /// Limit copied into sourceLimit, which both record limiters apply to the membership field.
    /// </summary>
    public class ExtendedLimits
    {
        public static int ExtendedLimit = 12;
    }
}
namespace App.Forms3
{
    using System.Collections;
    using App.Access;
    using App.Adapters2;
    using App.Binding;
    using App.Controls;
    using App.Formats;
    using App.Import2;
    using App.Resources;
    using ITypeProvider = App.Binding.ITypeProvider;

    /// <summary>
    /// Limits for natural-person details; several take their values from DefaultLimits and
    /// ExtendedLimits at construction.
    /// </summary>
    public class RecordLimiter : FieldTruncator
    {
        public int nameLimit = 100;
        public int codeLimit = 4;
        public int typeLimit = 6;
        public int descriptionLimit = 250;
        public int valueLimit = DefaultLimits.WideLimit;
        public int unitLimit = DefaultLimits.LargeLimit;
        public int rangeLimit = DefaultLimits.MaxLimit;
        public int sourceLimit = ExtendedLimits.ExtendedLimit;

        public RecordLimiter()
        {
        }

        /// <summary>
        /// Cuts the caption, then the name parts when Person() returns a record, then label,
        /// remark, contact role and membership. Surname uses codeLimit (4), given name typeLimit
        /// (6) and middle name descriptionLimit (250).
        /// </summary>
        public void Apply(INaturalPersonDetails person, ref ArrayList errors)
        {
            person.Caption(Truncate(((IMeetingInfo)person).Caption(), StringTable.MeetingCaption(), this.nameLimit, ref errors));

            if (person.Person() != null)
            {
                IPersonRecord b = person.Person();
                b.Surname(Truncate(b.Surname(), StringTable.SurnameCaption(), this.codeLimit, ref errors));
                b.GivenName(Truncate(b.GivenName(), StringTable.GivenNameCaption(), this.typeLimit, ref errors));
                b.MiddleName(Truncate(b.MiddleName(), StringTable.MiddleNameCaption(), this.descriptionLimit, ref errors));
            }

            ((ILabeledValue)person).SetLabel(Truncate(person.GetLabel(), StringTable.LabelCaption(), this.valueLimit, ref errors));
            person.Remark(Truncate(person.Remark(), StringTable.RemarkCaption(), this.unitLimit, ref errors));
            person.Contact().Role(Truncate(person.Contact().Role(), StringTable.RoleCaption(), this.rangeLimit, ref errors));
            person.Membership(Truncate(person.Membership(), StringTable.MembershipCaption(), this.sourceLimit, ref errors));
        }
    }

    /// <summary>
    /// Limits for legal-entity details: contact fields, registration data and the first ruling with
    /// its sheet and address.
    /// </summary>
    public class ExtendedRecordLimiter : FieldTruncator
    {
        public int idLimit = DefaultLimits.ShortLimit;
        public int titleLimit = DefaultLimits.MediumLimit;
        public int urlLimit = DefaultLimits.SmallLimit;
        public int sourceLimit = ExtendedLimits.ExtendedLimit;
        public int kindLimit = 9;
        public int statusLimit = 15;
        public int versionLimit = 10;
        public int ownerLimit = 250;
        public int ratingLimit = 2;
        public int scoreLimit = 2;
        public int sizeLimit = 20;
        public int widthLimit = 250;
        public int heightLimit = 9;
        public int depthLimit = 20;
        public int weightLimit = 250;
        public int colorLimit = DefaultLimits.MaxLimit;
        public int labelLimit = DefaultLimits.LargeLimit;

        public ExtendedRecordLimiter()
        {
        }

        public void Apply(ILegalEntityDetails entity, ref ArrayList errors)
        {
            entity.Contact().Email(Truncate(entity.Contact().Email(), StringTable.ContactEmailCaption(), this.idLimit, ref errors));
            entity.Contact().Fax(Truncate(entity.Contact().Fax(), StringTable.ContactFaxCaption(), this.titleLimit, ref errors));
            entity.Contact().Phone(Truncate(entity.Contact().Phone(), StringTable.ContactPhoneCaption(), this.urlLimit, ref errors));

            entity.Contact().Role(Truncate(entity.Contact().Role(), StringTable.ContactRoleCaption(), this.colorLimit, ref errors));
            entity.Contact().Organization(Truncate(entity.Contact().Organization(), StringTable.RemarkCaption(), this.labelLimit, ref errors));

            entity.Membership(Truncate(entity.Membership(), StringTable.MembershipCaption(), this.sourceLimit, ref errors));
            entity.LegalForm(Truncate(entity.LegalForm(), StringTable.LegalFormCaption(), this.kindLimit, ref errors));
            entity.FormCode(Truncate(entity.FormCode(), StringTable.FormCodeCaption(), this.statusLimit, ref errors));
            entity.RegistrationNumber(Truncate(entity.RegistrationNumber(), StringTable.RegistrationNumberCaption(), this.versionLimit, ref errors));
            entity.LiquidationInfo(Truncate(entity.LiquidationInfo(), StringTable.LiquidationInfoCaption(), this.ownerLimit, ref errors));
            entity.CreditNoticeDate(Truncate(entity.CreditNoticeDate(), StringTable.CreditNoticeDateCaption(), this.ratingLimit, ref errors));
            entity.CreditNoticeNumber(Truncate(entity.CreditNoticeNumber(), StringTable.CreditNoticeNumberCaption(), this.scoreLimit, ref errors));

            // Only the first entry of Rulings is limited, and only when the list is non-null and
            // non-empty.
            if (entity.Rulings() != null && entity.Rulings().Count > 0)
            {
                IRecordView C_2 = entity.Rulings()[0] as IRecordView;
                C_2.Caption(Truncate(C_2.Caption(), StringTable.RulingCaption(), this.sizeLimit, ref errors));
                // Sheet and Address are each checked for null, so missing parts are skipped rather
                // than created.
                if (C_2.Sheet() != null)
                {
                    IDetailsProvider B_2 = C_2.Sheet();
                    ((IAddressBook)B_2).Street(Truncate(B_2.Street(), StringTable.RulingStreetCaption(), this.widthLimit, ref errors));
                    if (B_2.Address() != null)
                    {
                        B_2.Address().IssueDate(Truncate(B_2.Address().IssueDate(), StringTable.IssueDateCaption(), this.heightLimit, ref errors));
                        B_2.Address().IssueNumber(Truncate(B_2.Address().IssueNumber(), StringTable.IssueNumberCaption(), this.depthLimit, ref errors));
                        B_2.Address().Issuer(Truncate(B_2.Address().Issuer(), StringTable.IssuerCaption(), this.weightLimit, ref errors));
                    }
                }
            }
        }
    }

    /// <summary>
    /// Applies all limits to one imported item: common name, reference and marker first, then the
    /// optional sub-limiters, where a null sub-limiter skips its step.
    /// </summary>
    public class LimitApplier : FieldTruncator
    {
        public DetailLimiter detailLimiter;
        public int maxLength = 255;
        public int noteLimit = 100;
        public int shortLimit = 12;
        public EntryLimiter entryLimiter;
        public ItemLimiter itemLimiter;
        public RecordLimiter recordLimiter;
        public ExtendedRecordLimiter extendedRecordLimiter;
        public NameLimiter nameLimiter;

        public LimitApplier()
        {
        }

        /// <summary>
        /// This overload leaves the extended, record and name limiters null, so ApplyTo skips their
        /// fields.
        /// </summary>
        public LimitApplier(DetailLimiter detailLimiter, EntryLimiter entryLimiter, ItemLimiter itemLimiter)
        {
            this.detailLimiter = detailLimiter;
            this.entryLimiter = entryLimiter;
            this.itemLimiter = itemLimiter;
        }

        public LimitApplier(DetailLimiter detailLimiter, EntryLimiter entryLimiter, ItemLimiter itemLimiter, ExtendedRecordLimiter extendedRecordLimiter, RecordLimiter recordLimiter, NameLimiter nameLimiter)
        {
            this.detailLimiter = detailLimiter;
            this.entryLimiter = entryLimiter;
            this.itemLimiter = itemLimiter;
            this.extendedRecordLimiter = extendedRecordLimiter;
            this.recordLimiter = recordLimiter;
            this.nameLimiter = nameLimiter;
        }

        /// <summary>
        /// Creates an applier with every sub-limiter at its default limits.
        /// </summary>
        public static LimitApplier Finish()
        {
            return new LimitApplier(new DetailLimiter(), new EntryLimiter(), new ItemLimiter(), new ExtendedRecordLimiter(), new RecordLimiter(), new NameLimiter());
        }

        /// <summary>
        /// Cuts the common fields with maxLength 255, noteLimit 100 and shortLimit 12, then
        /// delegates; every cut caption accumulates in the same errors list.
        /// </summary>
        public void ApplyTo(IReportable2 item, ref ArrayList errors)
        {
            ((INameHolder)item).Name4(Truncate(item.Name3(), StringTable.NameCaption(), this.maxLength, ref errors));
            item.SetReference(Truncate(item.GetReference(), StringTable.ReferenceCaption(), this.noteLimit, ref errors));
            (item as IMarkable).Marker(Truncate((item as IMarkable).Marker(), StringTable.MarkerCaption(), this.shortLimit, ref errors));

            if (this.nameLimiter != null)
            {
                // List items are limited only when the item implements IListProvider.
                if (item is IListProvider)
                {
                    this.nameLimiter.Apply((IListProvider)(object)item, ref errors);
                }
            }


            // Details are always limited here; the owner and resolved type get the same detail
            // limits when the item implements IPersonLink or ITypeProvider.
            if (this.detailLimiter != null)
            {
                this.detailLimiter.Apply(item.Details(), ref errors);

                if (item is IPersonLink)
                {
                    this.detailLimiter.Apply(((IPersonLink)(object)item).Owner(), ref errors);
                }

                if (item is ITypeProvider)
                {
                    this.detailLimiter.Apply(((ITypeProvider)(object)item).ResolvedType(), ref errors);
                }
            }

            // GetItemType decides the branch: natural persons get item and record limits. Any
            // other item is cast to ILegalEntity and gets entry and extended limits, so an item
            // that is neither throws InvalidCastException.
            if (typeof(INaturalPerson).IsAssignableFrom(item.GetItemType()))
            {
                INaturalPerson C = (INaturalPerson)(object)item;

                if (this.itemLimiter != null)
                {
                    this.itemLimiter.Apply(C, ref errors);
                }

                if (this.recordLimiter != null)
                {
                    this.recordLimiter.Apply(C as INaturalPersonDetails, ref errors);
                }
            }
            else
            {
                ILegalEntity D = (ILegalEntity)(object)item;

                if (this.entryLimiter != null)
                {
                    this.entryLimiter.Apply(D, ref errors);
                }

                if (this.extendedRecordLimiter != null)
                {
                    this.extendedRecordLimiter.Apply(D as ILegalEntityDetails, ref errors);
                }
            }
        }
    }
}
namespace App.Controls
{
    using App.Binding;

    /// <summary>
    /// Holds an approval flag and a note: IsApproved reads what SetChanged stores, and ApprovalNote
    /// reads what MigrateSection stores. They start as false and null.
    /// </summary>
    public class ChangeState : IStatusPair
    {
        private bool approved;
        private string note;

        public bool IsApproved()
        {
            return this.approved;
        }

        public void SetChanged(bool value)
        {
            this.approved = value;
        }

        public string ApprovalNote()
        {
            return this.note;
        }

        public void MigrateSection(string value)
        {
            this.note = value;
        }
    }
}
namespace App.Binding
{
#pragma warning disable ARCSA0005
    /// <summary>
    /// Exception type with only a parameterless constructor and a message constructor.
    /// </summary>
    public class ImportException : System.Exception
#pragma warning restore ARCSA0005
    {
        public ImportException()
        {
        }

        public ImportException(string message)
            : base(message)
        {
        }
    }
}
