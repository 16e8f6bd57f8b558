/*
 * Base for importers whose source is an XML string held in memory; it only stores the text for Do
 * in derived classes to parse.
 */
using System.Windows.Forms;


namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for AbstractParserFromXml.
	/// </summary>
	public abstract class AbstractImporterFromXmlBase : AbstractImporterBase
	{
        protected string m_XmlString;

        public AbstractImporterFromXmlBase(
			IImporterResolve importer_resolve, 
            string xmlstring
			) : base(importer_resolve)
		{
            m_XmlString = xmlstring;
        }

		public abstract override void Do();
	}
}
