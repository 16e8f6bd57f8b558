/*
 * Adds a target file name to the exporter base and swaps in a start message that names that file.
 * WriteAbsolutePathForFile chooses whether the message shows the full path or only the file name,
 * and it defaults to true. Subclasses still implement Do and open the file themselves.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
	public abstract class AbstractExporterToFileBase : AbstractExporterBase
	{
		protected string m_FileName;
		public abstract override void Do();

		public bool WriteAbsolutePathForFile = true;
		public AbstractExporterToFileBase(IEnumerable Subjects, int Count, string fname)
			: base(Subjects, Count)
		{
			m_FileName = fname;
		}

		public AbstractExporterToFileBase(IList Subjects, string fname)
			: base(Subjects)
		{
			m_FileName = fname;
		}

		public AbstractExporterToFileBase(IESHome home, string fname)
			: base(home)
		{
			m_FileName = fname;
		}

		public AbstractExporterToFileBase(IESHome home, string fname, bool WriteAbsolutePathForFile)
			: base(home)
		{
			this.m_FileName = fname;
			this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
		}

		/// <summary>
		/// Public so that exporters outside this hierarchy can reuse the same start message, as
		/// ExporterToXMLFile does.
		/// </summary>
		public class StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private int m_Count;
			private string m_FileName;
			private bool m_WriteAbsolutePathForFile;
			public StartMessageBuilder(int count, string fname, bool WriteAbsolutePathForFile)
			{
				m_Count = count;
				m_FileName = fname;
				m_WriteAbsolutePathForFile = WriteAbsolutePathForFile;
			}
			public string MessageText
			{
				get
				{
					// With the flag off, Path.GetFileName strips the directory, so
					// "C:\data\out.csv" is shown as "out.csv".
					string txt = m_WriteAbsolutePathForFile ? m_FileName : System.IO.Path.GetFileName(m_FileName);
					return String.Format("Начинаю экспорт ({0} {1}) в файл\r\n \"{2}\"",
						m_Count, OBVEVO.Common.CS.WordEnding.Objects.GetWordEnding(m_Count), txt);
				}
			}
		}

		protected override IMessageBuilder CreateStartMessage()
		{
			return new StartMessageBuilder(m_Count, m_FileName, this.WriteAbsolutePathForFile);
		}
	}
}
