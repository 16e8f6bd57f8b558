/*
 * Presents one CSV file as a batch holding a single unnamed source, which is read by a CSVReader
 * built from the stored path and properties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using OBVEVO.Common.CS;
using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Import.CSV_AO
{
	public class
		CSVConnection
		:
		ISourceBatch,IDisposable
	{

		#region ISourceBatch Members

		public void
			PrepareColumnParsersByDefault( ISource s, SettingsBase settings )
		{
		}
		
		string m_SourceFile;
		CSVProperties m_FileProps;
		public
			CSVConnection( string sourceFile, CSVProperties properties )
		{
			m_SourceFile = sourceFile;
			m_FileProps = properties;
		}

		public string
			SourceTitle
		{
			get
			{
				return string.Empty;
			}
		}

		public bool
			WantChooseFirstLine
		{
			get
			{
				return true;
			}
		}
		public IEnumerable
			GetSourceNames()
		{
			yield return string.Empty;
		}

		/// <summary>
		/// The index is ignored: every call opens a new CSVReader on the same file with the same
		/// properties.
		/// </summary>
		public ISource
			GetSource( int i )
		{
			return new CSVReader( m_SourceFile, m_FileProps );
		}

		#endregion
		public void Dispose()
		{

		}

	}
}
