using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Xml;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Shared XML import logic. The name of each LegalPerson or NaturalPerson element chooses the
	/// reader; all other elements are skipped.
	/// </summary>
	abstract public class ImportFromXMLBase : AbstractImporterFromFileBase
	{
		public delegate bool Delegate_ProcessDuplicatedSubjectException_DoStop(ITransaction t, DuplicatedEconomicItemException de,
			ImportFromXMLBase importer);

		public ImportFromXMLBase(IESHome home, string fname)
			: base(new SubjectsImporterResolve(home), fname)
		{
		}

		public ImportFromXMLBase(IESHome home, string fname, bool WriteAbsolutePathForFile)
			: base(new SubjectsImporterResolve(home), fname, WriteAbsolutePathForFile)
		{
		}

		public class InfoMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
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
					return String.Format("{0}-я позиция {1}-й строки : <{2}>",
						line_position, line_number, SubjectUtil.NameForList(m_Subject));
				}
			}
		}
		public class TransactionWarningsMessageBuilder : InfoMessageBuilder
		{
			private IEnumerable warningsCollection;
			public TransactionWarningsMessageBuilder
				(ISubject em, int line_num, int line_pos, IEnumerable warnings)
				: base(em, line_num, line_pos)
			{
				warningsCollection = warnings;
			}
			public override string MessageText
			{
				get
				{
					StringBuilder txt = new StringBuilder();
					txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й позиции {1}-й строки <{2}>",
						line_position, line_number, SubjectUtil.NameForList(m_Subject));
					foreach (string msg in warningsCollection)
					{
						txt.Append("\r\n");
						txt.Append("  ");
						txt.Append(msg);
					}
					return txt.ToString();
				}
			}
		}

		public class AlreadyExistsMessageBuilder : InfoMessageBuilder
		{
			private bool m_UpdateMode = false;
			public AlreadyExistsMessageBuilder(ISubject em, int line_num, int line_pos, bool um)
				: base(em, line_num, line_pos)
			{ m_UpdateMode = um; }
			public override string MessageText
			{
				get
				{
					string txt = SubjectUtil.NameForList(m_Subject);
					return String.Format("объект из {0}-й позиции {1}-й строки уже есть в базе (<{2}>){3}",
						line_position, line_number, txt, m_UpdateMode ? "\r\n   данные объекта в базе заменяются на импортируемые.." : "");
				}
			}
		}
		public IMessageBuilder CreateInfoMessage(ISubject em, int line_num, int line_pos)
		{
			return new InfoMessageBuilder(em, line_num, line_pos);
		}
		public IMessageBuilder CreateTransactionWarningsMessage
			(ISubject em, int line_num, int line_pos, IEnumerable warnings)
		{
			return new TransactionWarningsMessageBuilder(em, line_num, line_pos, warnings);
		}
		public IMessageBuilder CreateAlreadyExistsMessage(ISubject em, int line_num, int line_pos)
		{
			return new AlreadyExistsMessageBuilder(em, line_num, line_pos, false);
		}
		public IMessageBuilder CreateAlreadyExistsUpdateMessage(ISubject em, int line_num, int line_pos)
		{
			return new AlreadyExistsMessageBuilder(em, line_num, line_pos, true);
		}

		/// <summary>
		/// process_length and process_pos are in bytes for files or in lines for text. line_num and
		/// line_pos hold the position of the element being read, for messages and notes.
		/// </summary>
		protected long process_length;
		protected long process_pos;
		protected int line_num;
		protected int line_pos;
		public abstract override void Do();

		/// true - цикл должен быть завершен, иначе - нет
		public bool CommitAddSubject_DoStop(ISubject em,
			OBVEVO.Common.CS.BLL.ITransaction t, int read_count, ref int add_count)
		{
			try
			{
				t.Commit();
			}
			catch (DuplicatedEconomicItemException eee)
			{
				return m_ProcessDuplicatedSubjectException_DoStop(t, eee, this);
			}
			add_count++;
			IEnumerable warningsCollection = t.Warnings;
			if (warningsCollection == null)
			{
				return ProcessProgress_DoStop(process_length, process_pos,
					CreateInfoMessage(em, line_num, line_pos));
			}
			else
			{
				return ProcessWarning_DoStop(process_length, process_pos,
					CreateTransactionWarningsMessage(em, line_num, line_pos, warningsCollection));
			}
		}

		/// <summary>
		/// Virtual so that the string importer, which has no file, can leave the name out.
		/// </summary>
		public virtual void AppendFileNameNote(StringBuilder txt)
		{
			txt.Append(" файла\r\n \"");
			txt.Append(WriteAbsolutePathForFile ? m_FileName : Path.GetFileName(m_FileName));
			txt.Append("\"");
		}
		/// <summary>
		/// Appends the import source below any existing note, separated by a "---" line, so earlier
		/// notes are kept.
		/// </summary>
		private void UpdateNote(ISubject em)
		{
			if (WriteImportSourceToNote)
			{
				StringBuilder note_txt = new StringBuilder();
				if (!String.IsNullOrEmpty(((INoteable)em).Note))
				{
					note_txt.Append(((INoteable)em).Note);
					note_txt.Append("\r\n---\r\n");
				}
				note_txt.Append(ImporterResolve.Home.TimeProvider.Now);
				note_txt.Append(" Импортировано из ");
				note_txt.Append(line_pos);
				note_txt.Append("-й позиции ");
				note_txt.Append(line_num);
				note_txt.Append(" строки");
				AppendFileNameNote(note_txt);
				((INoteable)em).Note = note_txt.ToString();
			}
		}
		private void UpdateBlocker(ISubject em)
		{
			// An empty or null blocker leaves the item unchanged.
			if (!String.IsNullOrEmpty(m_UseBlocker))
			{
				IBlocked em_blocked = em as IBlocked;
				if (em_blocked != null) em_blocked.Blocker = m_UseBlocker;
			}
		}
		public bool ProcessLegalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			ITransaction t = ImporterResolve.Home.StartTransaction();

			ILegalPerson lp = ((IESHome)ImporterResolve.Home).AddLegalPerson(t);
			LegalPersonUtil.ReadFromXml(xmlReader, lp);
			UpdateNote(lp);
			UpdateBlocker(lp);
			read_count++;
			return CommitAddSubject_DoStop(lp, t, read_count, ref add_count);
		}
		public bool ProcessNaturalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			ITransaction t = ImporterResolve.Home.StartTransaction();

			INaturalPerson np = ((IESHome)ImporterResolve.Home).AddNaturalPerson(t);
			NaturalPersonUtil.ReadFromXml(xmlReader, np);
			UpdateNote(np);
			UpdateBlocker(np);
			read_count++;

			return CommitAddSubject_DoStop(np, t, read_count, ref add_count);
		}

		/// <summary>
		/// The position is captured before the element is read, because reading moves the reader
		/// past it.
		/// </summary>
		protected bool ReadXmlReaderNode_ShouldStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			line_num = xmlReader.LineNumber;
			line_pos = xmlReader.LinePosition;
			bool result = false;
			switch (xmlReader.Name)
			{
				case "LegalPerson":
					result = ProcessLegalPerson_DoStop(xmlReader, ref read_count, ref add_count);
					break;
				case "NaturalPerson":
					result = ProcessNaturalPerson_DoStop(xmlReader, ref read_count, ref add_count);
					break;
			}
			return result;
		}

		/// <summary>
		/// BaseStream is null for string input; progress then uses line numbers instead of byte
		/// positions.
		/// </summary>
		public void Do(XmlTextReader xmlReader, Stream BaseStream, ref int read_count, ref int add_count)
		{
			ProcessProgress_Start(process_length, CreateStartMessage(process_length));
			while (xmlReader.Read())
			{
				if (xmlReader.NodeType == XmlNodeType.Element)
				{
					if (ReadXmlReaderNode_ShouldStop(xmlReader, ref read_count, ref add_count))
					{
						// A stop request skips the remaining elements, but the finish message is
						// still reported.
						break;
					}
					process_pos = BaseStream == null ? xmlReader.LineNumber : BaseStream.Position;
				}
			}
			ProcessProgress_Finish(process_length, process_length, CreateFinishMessage(read_count, add_count));
		}

		#region m_ProcessDuplicatedSubjectException_DoStop
		private Delegate_ProcessDuplicatedSubjectException_DoStop m_ProcessDuplicatedSubjectException_DoStop_ = null;
		/// <summary>
		/// Defaults to registering a conflict and rolling back. Assign the delegate from
		/// CreateProcessDuplicatedSubjectException_MergeBasedOnNew_DoStop to merge instead.
		/// </summary>
		public Delegate_ProcessDuplicatedSubjectException_DoStop m_ProcessDuplicatedSubjectException_DoStop
		{
			get
			{
				if (m_ProcessDuplicatedSubjectException_DoStop_ == null)
				{
					m_ProcessDuplicatedSubjectException_DoStop_ = new Delegate_ProcessDuplicatedSubjectException_DoStop(
							ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop);
				}
				return m_ProcessDuplicatedSubjectException_DoStop_;
			}
			set
			{
				m_ProcessDuplicatedSubjectException_DoStop_ = value;
			}
		}
		public static bool ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop(ITransaction t, DuplicatedEconomicItemException de, ImportFromXMLBase importer)
		{
			bool result = importer.ProcessWarning_DoStop(importer.process_length, importer.process_pos,
					importer.CreateAlreadyExistsMessage((ISubject)de.m_NewItem,
					importer.line_num, importer.line_pos));
			importer.ImporterResolve.SafeRegisterConflict(de);
			t.Rollback();
			return result;

		}
		#endregion

		/// <summary>
		/// Builds a handler that merges the new data into the existing item inside the same
		/// transaction, instead of rolling it back.
		/// </summary>
		public static Delegate_ProcessDuplicatedSubjectException_DoStop CreateProcessDuplicatedSubjectException_MergeBasedOnNew_DoStop(GALRIRIX.Economic.Import.IResolver resolver)
		{
			return delegate(OBVEVO.Common.CS.BLL.ITransaction t, DuplicatedEconomicItemException de, ImportFromXMLBase importer)
			{
				bool result =
				importer.ProcessWarning_DoStop(importer.process_length, importer.process_pos,
					importer.CreateInfoMessage((ISubject)de.m_NewItem,
					importer.line_num, importer.line_pos));
					// The transaction is not committed or rolled back here; that is left to the
					// resolver.
					resolver.ResolveMerge(t, de.m_OldItem, de.m_NewItem);
				return result;
			};

		}


	}

	/// <summary>
	/// Imports from XML text. The text is passed in place of the file name and read from
	/// m_FileName.
	/// </summary>
	public class ImporterFromXMLString : ImportFromXMLBase
	{
		public ImporterFromXMLString(IESHome home, string xmlstring)
			: base(home, xmlstring)
		{
		}

		public override void AppendFileNameNote(StringBuilder txt)
		{
			// нечего указывать
		}

		class MessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private long m_Length;
			public MessageBuilder(long length)
			{
				m_Length = length;
			}
			public string MessageText
			{
				get
				{
					return String.Format("Начинается чтение xml текста ({0} строк)", m_Length);
				}
			}
		}

		/// <summary>
		/// Counts newline characters. Adding 1 gives the line total, so text without newlines
		/// counts as 1 line.
		/// </summary>
		private int GetNumberRows(string text)
		{

			int iLenght = 0;
			foreach (char ch in text)
				if (ch == '\n') iLenght++;
			return iLenght;
		}
		protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
		{
			return new MessageBuilder(length);
		}

		public override void Do()
		{
			// открыть строку как файл для чтения

			using (StringReader myStringReader = new StringReader(m_FileName))
			{
				using (System.Xml.XmlTextReader xmlReader = new XmlTextReader(myStringReader))
				{
					// External entities and DTDs are not resolved.
					xmlReader.XmlResolver = null;
					int read_count = 0;
					int add_count = 0;/// эти два числа всего лишь переменные, чтобы передать их в Do
					try
					{
						this.process_length = this.GetNumberRows(this.m_FileName) + 1;
						Do(xmlReader, null, ref read_count, ref add_count);
					}
					catch (XmlException e)
					{

						string errorMessage = string.Format("Ошибка в структуре xml-строки - {0}", e.Message);
						base.ProcessProgress_Error(this.process_length, this.process_length,
							new OBVEVO.Common.CS.Common.StringMessageBuilder(errorMessage));

						base.ProcessProgress_Finish(this.process_length, this.process_length,
							CreateFinishMessage(read_count, add_count));

					}

				}
			}
		}
	}

}
