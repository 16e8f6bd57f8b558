/*
 * Saves the target XML report to a temporary file and passes it to a WordSession, which saves it
 * under the requested name unless silence mode is on. Attach reserves two progress steps, one for
 * each Status.Close in Open, and the inherited TryFinish is checked before each stage to stop
 * early.
 */
namespace App.Import
{
	using System.Xml.Xsl;
	using App.Adapters;
	using App.Appointments;
	using App.Elements;

	public class ExcelFileReportWriter:ReportBase, IDocumentLoader
	{
		protected WordSession excelWriter;

		public ExcelFileReportWriter()
		{
			excelWriter = new WordSession();
			Output = excelWriter;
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
					excelWriter.Visible = show;
					excelWriter.SaveAsAndReopen(tempPath, fileName, Target.a());
				}

				// Skeleton mode leaves the temporary file on disk.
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
