/*
 * Imports legal persons from a semicolon-separated file whose first line is a header. Do reads the
 * file line by line and measures progress in bytes of the underlying stream. Each data line with
 * three or four fields becomes a new legal person in its own transaction. added_process commits
 * that transaction and reports success or warnings; a duplicate is reported, registered as a
 * conflict with SubjectsImporterResolve, and rolled back. Any reporting call can ask to stop, and
 * that true result passes back through the helpers to end Do early.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.Common;
using OBVEVO.Common.CS.BLL;
 

namespace GALRIRIX.Economic.Subjects
{
	public class ImporterFromCSV: AbstractImporterFromFileBase
	{
		/// <summary>
		/// A plain Split gives quotes no special meaning, so a semicolon inside a quoted field
		/// still splits it.
		/// </summary>
		private static char[] csvSeparator = new char[]{';'};
		/// <summary>
		/// Shared between Do and the helpers as the total and the current point for every progress
		/// call.
		/// </summary>
		private long file_length = 0;
		private long file_position = 0;

		public ImporterFromCSV(IESHome home, string fname)
			: base(new SubjectsImporterResolve(home), fname)
		{}
		public ImporterFromCSV(IESHome home, string fname, bool WriteAbsolutePathForFile)
			: base(new SubjectsImporterResolve(home), fname, WriteAbsolutePathForFile)
		{}

		/// <summary>
		/// Base per-line message showing the line number and the subject's list name; subclasses
		/// override MessageText.
		/// </summary>
		private class MessageBase: OBVEVO.Common.CS.Common.IMessageBuilder
		{
			protected ISubject m_Subject;
			protected int number_line;
			public MessageBase(ISubject em, int line_num)
			{
				m_Subject = em;
				number_line = line_num;
			}
			public virtual string MessageText
			{
				get
				{
					return String.Format("{0}-я строка : <{1}>",
						number_line, SubjectUtil.NameForList(m_Subject));
				}
			}
		}
		private class MessageWarnings: MessageBase
		{
			private IEnumerable warningsCollection;
			public MessageWarnings(ISubject em, int line_num, IEnumerable warnings)
				: base(em, line_num)
			{
				warningsCollection = warnings;
			}
			public override string MessageText
			{
				get
				{
					StringBuilder txt = new StringBuilder();
					txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й строки <{1}>",
						number_line, SubjectUtil.NameForList(m_Subject));
					// Each warning is enumerated as a string and placed on its own indented line.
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

		private class MessageAlreadyExists: MessageBase
		{
			public MessageAlreadyExists(ISubject em, int line_num)
				: base(em, line_num)
			{ }
			public override string MessageText
			{
				get
				{
					string txt = SubjectUtil.NameForList(m_Subject);
					return String.Format("объект из {0}-й строки уже есть в базе (<{1}>)",
						number_line, txt);
				}
			}
		}

		#region Message Builders

		private IMessageBuilder CreateMessage(ISubject em, int line_number)
		{
			return new MessageBase(em, line_number);
		}
		private IMessageBuilder CreateMessage(ISubject em, int line_number, IEnumerable warnings)
		{
			return new MessageWarnings(em, line_number, warnings);
		}
		private IMessageBuilder CreateAlreadyExistsMessage(ISubject em, int line_number)
		{
			return new MessageAlreadyExists(em, line_number);
		}
		#endregion

		#region Do

		public override void Do()
		{
			StreamReader fr = new StreamReader(this.m_FileName, System.Text.Encoding.Default);
			// StreamReader buffers its input, so the base stream's Position shows how far the
			// buffer has read, not the exact end of the current line.
			Stream s = fr.BaseStream;
			file_length = s.Length;

			try
			{
				ProcessProgress_Start(file_length, CreateStartMessage(file_length));

				// Discards the header line. An empty file produces no rows and no finish message.
				if (fr.ReadLine() != null)
				{

					string line;
					int line_num = 1;
					int num_added = 0;
					int num_read = 0;

					while ((line = fr.ReadLine()) != null)
					{
						file_position = s.Position;
						if (this.Do(line, line_num, ref num_added, ref num_read)) return;
						line_num++;
					}
					// The finish message reports how many rows were read and how many were added.
					ProcessProgress_Finish(file_length, file_length, CreateFinishMessage(num_read, num_added));
				}
			}
			finally
			{
				fr.Close();
			}
		}

		private bool Do(string line, int line_num, ref int num_added, ref int num_read)
		{
			// "\"Alpha\";101000;Main st" gives three fields and is accepted; with an email
			// appended it gives four. Two or five fields take the warning branch.
			string[] arr_str = line.Split(csvSeparator);
			if ((arr_str.Length != 3) && (arr_str.Length != 4))
			{
				string msg = string.Format("неправильный формат в строке {0}!", line_num);
				// A malformed line only raises a warning, and the import continues unless the
				// warning handler asks to stop.
				if (ProcessWarning_DoStop(file_length, file_position,
					new StringMessageBuilder(msg))) return true;
			}
			else
			{
				// Each accepted line gets its own transaction, which added_process either commits
				// or rolls back.
				ITransaction t = ImporterResolve.Home.StartTransaction();
				ILegalPerson lp = ((IESHome)ImporterResolve.Home).AddLegalPerson(t);
				// The same unquoted text sets both the short name and the full name.
				string shortname = ReplaceInConversion(arr_str[0]);
				lp.ShortName = shortname;
				lp.Name = shortname;
				IFullAddressed lp_fa = lp as IFullAddressed;
				// Subjects that expose a separate legal address receive the values there; the
				// others use their general Address.
				IAddress adInfo = (lp_fa == null) ? lp.Address : lp_fa.LegalAddress;
				//если формат csv файла стандартный, он содержит KNAME, INDEX, ADRESS
				adInfo.ZipCode = arr_str[1];
				adInfo.AddressLine = arr_str[2];
				if (arr_str.Length == 4)
				{
					lp.Email = arr_str[3];
				}

				string filename = WriteAbsolutePathForFile ? this.m_FileName : Path.GetFileName(this.m_FileName);
				if (this.WriteImportSourceToNote)
				{
					lp.Note = String.Format("{0} Импортировано из {1} строки файла\r\n \"{2}\"",
						ImporterResolve.Home.TimeProvider.Now, line_num, filename);
				}
				// Counted before the commit, so a duplicate counts as read but not as added.
				num_read++;	
				if (this.added_process(lp, t, line_num, ref num_added)) return true;

			}
			return false;
		}

		/// <summary>
		/// Returns true only when a progress or warning call asks to stop.
		/// </summary>
		private bool added_process(ISubject lp, ITransaction t, int line_num, ref int num_added)
		{
			try
			{
				t.Commit();
				num_added++;
                // Null warnings mean a clean commit, which gets a normal progress message;
                // otherwise a warning message lists them.
                IEnumerable warningsCollection = t.Warnings;
                if (warningsCollection == null)
                {
                    if (ProcessProgress_DoStop(file_length, file_position,
                        CreateMessage(lp, line_num))) return true;
                }
                else
                {
                    if (ProcessWarning_DoStop(file_length, file_position,
                         CreateMessage(lp, line_num, warningsCollection))) return true;
                }
			}
            catch (DuplicatedEconomicItemException eee)
            {
                // The stop answer is taken first; then the conflict is registered and the
                // transaction rolled back before that answer is returned.
                bool result = ProcessWarning_DoStop(file_length, file_position,
                    CreateAlreadyExistsMessage((ISubject)eee.m_NewItem, line_num));
                ImporterResolve.SafeRegisterConflict(eee);
                t.Rollback();
                return result;
            }
			return false;
		}

        /// <summary>
        /// Removes one pair of surrounding quotes and collapses doubled quotes, so the raw field "A
        /// ""B""" (quotes included) becomes A "B".
        /// </summary>
        private string ReplaceInConversion(string txt)
        {
            if (txt.StartsWith("\"") && txt.EndsWith("\""))
            {
                txt = txt.Remove(0, 1);
                txt = txt.Remove(txt.Length - 1, 1);
            }

            txt = txt.Replace("\"\"", "\"");
            return txt;
        }

		#endregion

	}
}
