/*
 * Exports subjects as XML under a single EconomicMembers root element. ExporterToXMLWriter writes
 * to an XmlWriter held in m_XmlWriter, and SubjectUtil.WriteToXml serializes each subject, with
 * progress reported per item as in the CSV exporter. ExporterToXMLFile creates a file writer,
 * assigns it to m_XmlWriter just before calling the base Do, and clears it afterwards.
 */
using System.Collections;
using System.Xml;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
	public class ExporterToXMLWriter : AbstractExporterBase
	{
		/// <summary>
		/// Must be set before Do runs. The constructors that take no writer leave it null, so they
		/// need a subclass that assigns it, as ExporterToXMLFile does.
		/// </summary>
		protected XmlWriter m_XmlWriter;
		public ExporterToXMLWriter(IEnumerable Subjects, int Count)
			: base(Subjects, Count)
		{
		}

		public ExporterToXMLWriter(IList Subjects)
			: base(Subjects)
		{
		}

		public ExporterToXMLWriter(IESHome home)
			: base(home)
		{
		}

		public ExporterToXMLWriter(IList Subjects,XmlWriter writer)
			: base(Subjects)
		{
			m_XmlWriter = writer;
		}

		/// <summary>
		/// Builds indented XML in memory and returns it as a string.
		/// </summary>
		public static string WriteToXMLString(IList Subjects)
		{
			System.IO.StringWriter fw = new System.IO.StringWriter();
			XmlTextWriter xw = new XmlTextWriter(fw);
			xw.Formatting = Formatting.Indented;
			new ExporterToXMLWriter(Subjects, xw).Do();
			return fw.ToString();
		}

		public override void Do()
		{
			try
			{
				m_XmlWriter.WriteStartDocument();
				m_XmlWriter.WriteStartElement("EconomicMembers");
				ProcessProgress_Start(m_Count, CreateStartMessage());
				int num = 1;
				foreach (object obj in m_Subjects)
				{
					ISubject subject = obj as ISubject;
					if (subject != null)
					{
						SubjectUtil.WriteToXml(m_XmlWriter, subject);
						if (ProcessProgress_DoStop(m_Count, num, CreateInfoMessage(subject, num)))
							return;

					}
					++num;
				}
				ProcessProgress_Finish(m_Count, m_Count, CreateFinishMessage());
			}
			finally
			{
				// Runs on a stop or an exception as well, so the root element is closed whenever
				// output ends.
				m_XmlWriter.WriteFullEndElement();
			}
		}
	}

	public class ExporterToXMLFile: ExporterToXMLWriter
	{
		private string m_FileName;
		public bool WriteAbsolutePathForFile = true;
		public ExporterToXMLFile(IEnumerable Subjects, int Count, string fname): base(Subjects, Count)
		{
			m_FileName = fname;
		}

		public ExporterToXMLFile(IList Subjects, string fname): base(Subjects)
		{
			m_FileName = fname;
		}

		public ExporterToXMLFile(IESHome home, string fname): base(home)
		{
			m_FileName = fname;
		}

		public ExporterToXMLFile(IESHome home, string fname, bool WriteAbsolutePathForFile): 
			base(home)
		{
			m_FileName = fname;
			this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
		}

		public override void Do()
		{
			// Creates or overwrites the file in the system default encoding.
			XmlTextWriter writer = new System.Xml.XmlTextWriter(this.m_FileName,
				System.Text.Encoding.Default);
			try
			{
				writer.Formatting = System.Xml.Formatting.Indented;
				m_XmlWriter = writer;
				base.Do();
			}
			finally
			{
				// Cleared so that the inherited field never keeps a writer that has been closed.
				m_XmlWriter = null;
				writer.Flush();
				writer.Close();
			}
		}

		/// <summary>
		/// Reuses the file start message from AbstractExporterToFileBase, because this class does
		/// not derive from it.
		/// </summary>
		protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage()
		{
			return new AbstractExporterToFileBase.StartMessageBuilder(m_Count, m_FileName, WriteAbsolutePathForFile);
		}
	}
	
}
