/*
 * Builds a document instance from registered metadata and renders it. The id-based constructor
 * copies the metadata that DocumentFactory loaded for that id, then creates one element per
 * configured element id through ElementFactory. Rendering goes from ConvertToXmlDom, which wraps
 * each element's XML under an "elements" root, to GenerateHTML, which applies the Form path as an
 * XSLT stylesheet. An XML skeleton copy is then written beside the output when skeleton mode is
 * on.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Xsl;
using System.Collections;
using System.Text;

namespace OBVEVO.Reports.CS.ReportLib 
{
	using log4net;

	/// <summary>
	/// Электронная версия документа
	/// </summary>
	public class Document : DocumentMetaInfo, IDocument
	{
		protected ArrayList _elems;

		public object Context => _context;

        /// <summary>
        /// Type.Missing marks that no data model was given, as with the parameterless constructor.
        /// </summary>
        protected object _context = Type.Missing;
  
		/// <summary>
        /// Создается пустая заготовка документа
		/// </summary>
		public Document() 
		{
			Init();
		}

		/// <summary>
        /// Создается заготовка документа для редактирования
		/// </summary>
		/// <param name="context">модель данных</param>
        public Document(Object context) 
		{
			this._context = context;
			Init();
		}

		/// <summary>
        /// Выполняется инстанцирование документа
		/// </summary>
		/// <param name="id">ключ документа</param>
		/// <param name="context">модель данных</param>
        public Document(string id, Object context) 
		{
			this._context = context;

			DocumentMetaInfo meta = DocumentFactory.TheInstance.GetMetaInfo(id);
			if (meta == null)
                throw new ApplicationException(
					String.Format("Configuration error: meta data of document id='{0}' not found.", id)
					);

			// Fields are copied one by one, and _elemIds is assigned by reference, so this
			// document and the metadata share the same id list.
			_id = meta._id;
			_name = meta._name;
			_engine = meta._engine;
			_form = meta._form;
			_blank = meta._blank;
			_desc = meta._desc;
			_elemIds = meta._elemIds;

			// Init has to run after the copy because InitElements walks ElementIdList. With the
			// other two constructors that list is the empty one made by the base constructor, so
			// no elements are produced.
			Init();
		}

		private void Init()
		{
			_elems = new ArrayList();
			InitElements();
		}
        
		/// <summary>
		/// Инициализация дочерних элементов
		/// </summary>
        protected virtual void InitElements()
		{
			ArrayList faults = new ArrayList();

			foreach ( String id in ElementIdList )
			{
				try 
				{
					// ElementFactory yields a null type for an unregistered id, and
					// Activator.CreateInstance then throws ArgumentNullException, which is caught
					// below. Such ids are skipped and the document keeps its other elements; any
					// other exception ends construction.
					AddElement(ElementFactory.TheInstance.Produce(id));
				}
                catch (ArgumentNullException)
				{
					faults.Add(id);
				}
				catch (Exception ex)
				{
					throw ex;
				}
			} 
		}

		/// <summary>
        /// Добавляется элемент документа
		/// </summary>
		/// <param name="elem">элемент</param>
		public void AddElement(IElement elem)
		{
            _elems.Add(elem);
		}

		/// <summary>
        /// Возвращается коллекция элементов документа
		/// </summary>
		/// <returns>коллекция</returns>
        public ICollection GetElements()
		{
			return _elems;
		}

		/// <summary>
        /// Документ имеет интерактивные элементы?
		/// </summary>
		/// <returns>да/нет</returns>
        public bool IsInteractive()
		{
			bool isInteractive = false;
			// Only top-level elements are checked; one of kind USER is enough to stop the scan.
			foreach (IElement elem in _elems)
			{
                if (elem.Kind == ElementKind.USER)
				{
					isInteractive = true;
					break;
				}
			}
			return isInteractive;
		}

        public static Encoding Encoding = Encoding.Default;

		public virtual XmlDocument ConvertToXmlDom()
		{
			XmlDocument dom = new XmlDocument();
			dom.AppendChild(dom.CreateXmlDeclaration("1.0", "windows-1251", null));

			XmlElement parent = dom.CreateElement("elements");
			dom.AppendChild(parent);

			foreach (IElement e in _elems)
			{
				parent.AppendChild(e.ConvertToXmlElement(dom));
			}
			return dom;
		}

		internal static string _GenTmpName(string pfx, string sfx)
		{
			// The name is TmpDir plus prefix, current tick count, a dot and the suffix, so "" and
			// "html" give TmpDir/<ticks>.html.
			return Path.Combine( Config.TheInstance.TmpDir, pfx + DateTime.Now.Ticks + "." + sfx );
		}

		internal string SaveAsHtml()
		{
			return SaveAsHtml(_GenTmpName("", "html"));
		}

		public string SaveAsHtml(string fname)
        {
			XmlDocument xmldom = ConvertToXmlDom();

			GenerateHTML(fname, Form, xmldom);

            WriteSkeleton(fname);
			
			return fname;
		}
		
		public static void GenerateHTML(string fname, string fileStyle, XmlDocument xmldom)
        {
            using (StreamWriter writer = new StreamWriter(fname, false, Encoding))
            {
                XslCompiledTransform xsl = new XslCompiledTransform();

                xsl.Load(fileStyle);

                using (XmlTextWriter w = new XmlTextWriter(writer))
                {
                    w.Formatting = Formatting.Indented;
                    xsl.Transform(xmldom, null, w);
                }
                writer.Close();
            }
        }

        public void WriteSkeleton(string fname)
        {
            // The skeleton is a second ConvertToXmlDom pass saved as plain XML to fname +
            // ".skeleton", written only in skeleton mode.
            if (Config.TheInstance.SkeletonMode)
			{
				_log.DebugFormat(
					"Writing skeleton to file {0}", fname
					);

                StreamWriter writer = new StreamWriter(fname + ".skeleton", false, Encoding);
                ConvertToXmlDom().Save(writer);
                writer.Close();
			}
        }

    }
}
