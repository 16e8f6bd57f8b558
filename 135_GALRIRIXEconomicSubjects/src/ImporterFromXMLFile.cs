/*
 * Reads subjects from an XML file through the base class's reader-driven Do overload, with the
 * file's byte length as the progress total. A malformed file is reported as an error, followed by
 * a finish message with the counts reached so far. The reader and the stream are closed in every
 * case.
 */
using System.IO;
using System.Xml;

namespace GALRIRIX.Economic.Subjects
{
	public class ImporterFromXMLFile : ImportFromXMLBase
	{
		public ImporterFromXMLFile( IESHome home, string fname ) : base( home, fname )
		{
		}

		public ImporterFromXMLFile( IESHome home, string fname, bool WriteAbsolutePathForFile ) : base( home, fname, WriteAbsolutePathForFile )
		{
		}

		public override void Do()
		{
			StreamReader rd = null;
			XmlTextReader xmlReader = null;
			Stream BaseStream = null;
	
			int children_added = 0, children_error = 0;

			try
			{
				rd = new StreamReader( m_FileName, System.Text.Encoding.Default );
				xmlReader = new XmlTextReader( rd );
				// With no resolver, external resources referenced by the file, such as a DTD, are
				// not fetched.
				xmlReader.XmlResolver = null;
				BaseStream = rd.BaseStream;

				process_length = BaseStream.Length;
				// The counts are passed by ref so the catch block can report partial totals.
				Do( xmlReader, BaseStream, ref children_added, ref children_error );
			}
			catch ( XmlException ex )
			{
				string msg =
					string.Format( "Ошибка в структуре xml-файла (возможно он испорчен) - {0}", ex.Message );

				this.ProcessProgress_Error( process_length, process_length, new OBVEVO.Common.CS.Common.StringMessageBuilder( msg ) );
				this.ProcessProgress_Finish( process_length, process_length, CreateFinishMessage( children_added, children_error ) );
			}
			finally
			{
				// Either reader may still be null if opening the file failed.
				if ( xmlReader != null ) xmlReader.Close();
				if ( rd != null ) rd.Close();
			}
		}
	}
}
