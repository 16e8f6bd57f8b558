/*
 * Exposes one CSV file as a batch with a single unnamed source. The connection only keeps the file
 * name and parsing properties; the file itself is read by a new CSVReader each time GetSource is
 * called.
 */
using System.Collections;
using System.IO;

using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Import.CSV_AO
{
	public class CSVConnection : ISourceBatch
	{
		public string SourceTitle
		{
			get
			{
				return string.Empty;
			}
		}
		public bool WantChooseFirstLine
		{
			get { return true; }
		}

        public void PrepareColumnParsersByDefault(ISource s, SettingsBase settings)
        {
        }

		protected string filename;
		protected CSVProperties properties;

		/// <summary>
		/// csv constructor
		/// </summary>
		/// <param name="sourceFile">File name</param>
		/// <param name="properties"></param>
		public CSVConnection(string sourceFile, CSVProperties properties)
		{
			this.filename = sourceFile;
			this.properties = properties;
		}

		#region SourceBatch members
		public IEnumerable GetSourceNames()
		{
			// The batch always reports exactly one source, and its name is the empty string.
			yield return string.Empty;
		}

		public ISource GetSource(int i)
		{
            // The index is ignored: any value of i gives a fresh CSVReader over the same file and
            // properties.
            return new CSVReader(this.filename, this.properties);
		}

		public void Dispose()
		{
		}
		#endregion
	}
}
