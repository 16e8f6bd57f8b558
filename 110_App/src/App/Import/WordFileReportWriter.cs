/*
 * Saves the target XML report to a temporary file and hands it to a DocumentManager, which saves
 * it under the requested name unless silence mode is on. Attach reserves two progress steps for
 * the two Status.Close calls, and the inherited TryFinish is checked before each stage to stop
 * early.
 */
namespace App.Import
{
	using System.Xml.Xsl;
	using App.Adapters;
	using App.Appointments;
	using App.Elements;

	public class WordFileReportWriter:ReportBase, IDocumentLoader
	{
		protected DocumentManager documentWriter;

		public WordFileReportWriter()
		{
			documentWriter = new DocumentManager();
			Output = documentWriter;
		}

		public void Attach(IComNode target, IEventSource status)
		{
			this.Target = target;
			this.Status = status;
			Status.SelectIndex(2);
		}

		public void Detach()
		{
			this.Load(string.Empty);
		}

		public void Load(string fileName)
		{
			this.Open(fileName, true);
		}

		public void Open(string fileName, bool show)
		{
			try
			{
				if (this.TryFinish())
					return;

				Status.Close();
				string tempPath = ((XmlReport)Target).SaveToTemp();
				
				if (this.TryFinish())
					return;

				Status.Close();

				if (! AppSettings2.Instance.SilenceMode)
				{
					documentWriter.SetCreateNew(show);
					documentWriter.SaveDocument(tempPath, fileName, Target.a());
				}

				// Skeleton mode keeps the temporary file.
				if (! AppSettings2.Instance.SkeletonMode)
					System.IO.File.Delete(tempPath);
			}
			catch
			{
				Output.B();
				throw;}
		}
	}
}
