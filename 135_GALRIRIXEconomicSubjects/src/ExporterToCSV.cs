/*
 * Writes subjects to a semicolon-separated file in the system default encoding. It writes one
 * header line, then one row per subject through SubjectUtil.WriteToCsv, and reports progress after
 * each row.
 */
using System.Collections;
using System.Text;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
	public class ExporterToCSV : AbstractExporterToFileBase
	{
		public ExporterToCSV(IEnumerable Subjects, int Count, string fname)
			: base(Subjects, Count, fname)
		{}

		public ExporterToCSV(IList Subjects, string fname)
			: base(Subjects, fname)
		{ }

		public ExporterToCSV( IESHome home, string fname )
			: base( home, fname )
		{}
		public ExporterToCSV(IESHome home, string fname, bool WriteAbsolutePathForFile )
			: base(home, fname, WriteAbsolutePathForFile)
		{ }

		private const string sepDelimiter = ";";
		/// <summary>
		/// The header has four columns; ImporterFromCSV reads rows of three or four fields in this
		/// order and skips the first line as a header.
		/// </summary>
		private void WriteHeader(System.IO.TextWriter fw)
		{
			fw.Write("Краткое наименование K_NAME");
			fw.Write(sepDelimiter);
			fw.Write("Почтовый индекс (юрид) INDEX");
			fw.Write(sepDelimiter);

			fw.Write("Адрес (юрид) ADRESS");
			fw.Write(sepDelimiter);

			fw.WriteLine("Email");
		}

		public override void Do()
		{
			// Passing false overwrites any existing file. The finally block closes the writer on
			// every exit, including the early return on a user stop.
			System.IO.TextWriter fw = new System.IO.StreamWriter(this.m_FileName, false, Encoding.Default);

			try
			{
				WriteHeader(fw);
				
				ProcessProgress_Start(m_Count, CreateStartMessage());
				int num = 1;
				// Items that are not ISubject are skipped but still advance num, so the reported
				// numbers stay aligned with positions in the sequence.
				foreach (object obj in m_Subjects)
				{
					ISubject subject = obj as ISubject;
					if (subject != null)
					{
						SubjectUtil.WriteToCsv(fw, subject, sepDelimiter);
						if (ProcessProgress_DoStop(m_Count, num, CreateInfoMessage(subject, num)))
							return;
					}
					++num;
				}
				// Reached only when the loop completes, because a stop returns before it.
				ProcessProgress_Finish(m_Count, m_Count, CreateFinishMessage());
			}
			finally
			{
				fw.Close();
			}
		}
		
	}
}
