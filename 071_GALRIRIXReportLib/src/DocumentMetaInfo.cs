using System.Windows.Forms;
using System.Collections;
using log4net;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Implemementation of IDocumentMetaInfo
	/// </summary>
	public class DocumentMetaInfo: IDocumentMetaInfo
	{
		/// <summary>
		/// Log facility
		/// </summary>
		protected static ILog _log = LogManager.GetLogger("Document");
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal const string _pfx = "DOC\t\t";
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _id = "generic";
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _name = "Новый документ";
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _engine = EngineFactory.WORD_XSLT_ENGINE;
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _blank = string.Empty;
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _form = string.Empty;
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal string _desc = string.Empty;
		/// <summary>
		/// Protected members
		/// </summary>
		protected internal ArrayList _elemIds;
		/// <summary>
		/// Creates empty element id list
		/// </summary>
		internal DocumentMetaInfo()
		{
			// Element ids keep insertion order; duplicates are not rejected.
			_elemIds = new ArrayList();
		}
		/// <summary>
		/// Adds element id to the list
		/// </summary>
		internal void AddElementId(string id)
		{
			_elemIds.Add(id);
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public string Id
		{
			get { return _id; }
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public string Name
		{
			get { return _name; }
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public string Engine
		{
			// Defaults to the WORD_XSLT key, which must match a key registered in EngineFactory or
			// Produce throws.
			get { return _engine; }
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public string Form
		{
			get { return _form; }
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public string Blank
		{
			// Empty by default; the field-filling engines open it as the template.
			get { return _blank; }
		}
		/// <summary>
		/// See interface description
		/// </summary>
		public ArrayList ElementIdList
		{
			// Returns the live list, so changes made by callers change this object.
			get { return _elemIds; }
		}
	}
}
