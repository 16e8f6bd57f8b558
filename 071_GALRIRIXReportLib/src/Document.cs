/*
 * Builds a report document from configured metadata and renders it as HTML. The id constructor
 * copies the document's metadata from the DocumentFactory singleton and then creates one element
 * per element id through ElementFactory. ConvertToXmlDom gathers the elements' XML under an
 * 'elements' root. SaveAsHtml runs that DOM through the XSL stylesheet named by Form into a file.
 * In skeleton mode it also saves the raw DOM next to that file.
 */
#region Using

using System;
using System.IO;
using System.Reflection;
using System.Collections;
using System.Text;

using System.Xml;
using System.Xml.Xsl;

#endregion

namespace GALRIRIX.ReportLib
{
	public class Document : DocumentMetaInfo, IDocument
	{
// attributes
// public:
        /// <summary>
        /// кодировка генерируемого документа
        /// </summary>
        public static Encoding Encoding = Encoding.Default;

// read-only properties        
        /// <summary>
        /// context документа
        /// </summary>
        public object Context { get { return _context; } }

// protected:
        /// <summary>
        /// список элементов документа
        /// </summary>
		protected ArrayList _elems;

		/// <summary>
		/// Context returns Type.Missing when the parameterless constructor was used, because this
		/// initial value is never replaced.
		/// </summary>
		protected object _context = Type.Missing;

// public methods
		public Document()
		{
			Init();
		}

        /// <summary>
        /// 
        /// </summary>
        /// <param name="context">context-переменная</param>
		public Document(object context)
		{
			_context = context;
			Init();
		}		

        /// <summary>
        /// 
        /// </summary>
        /// <param name="id">service id</param>
        /// <param name="context">context-переменная</param>
		public Document(string id, object context)
		{
			_context = context;
			// GetMetaInfo returns null for an id that DocumentFactory never loaded, and that case
			// is reported as a configuration error.
			DocumentMetaInfo meta = DocumentFactory.TheInstance.GetMetaInfo(id);
			if (meta == null)
			{
				throw new ApplicationException(string.Format("Configuration error: meta data of document id='{0}' not found.",id));
			}
			// All metadata fields, including the element id list, are copied before Init.
			// InitElements runs during construction and builds elements from ElementIdList.
			_id = meta._id;
			_name = meta._name;
			_engine = meta._engine;
			_form = meta._form;
			_blank = meta._blank;
			_desc = meta._desc;
			_elemIds = meta._elemIds;

			Init();
		}

		private void Init()
		{
			_elems = new ArrayList();
			InitElements();
		}

		protected virtual void InitElements()
		{
			ArrayList notFound = new ArrayList();
			foreach (string elemId in ElementIdList)
			{
				try
				{
					// ElementFactory.Produce looks the id up in a Hashtable. An unregistered id
					// yields a null Type, and Activator.CreateInstance(null) throws
					// ArgumentNullException. Such ids are therefore collected in notFound instead
					// of stopping construction.
					AddElement(
						ElementFactory.TheInstance.Produce(elemId)
						);
				}
                catch (ArgumentNullException)
                {
                    // ничего страшного, если форма содержит элемент, которого нет в БД
                    // - просто вызываем соответствующий диалог выбора                        
                    notFound.Add(elemId);
                }
                catch (Exception e)
                {
                    throw e;
                }
			}
		}

        /// <summary>
        /// 
        /// </summary>
        /// <param name="elem">добавляемый элемент</param>
		public void AddElement(IElement elem)
		{
			_elems.Add(elem);
		}

		/// <summary>
		/// Возвращает список элементов документа
		/// </summary>
		/// <returns>список элементов документа</returns>
		public ICollection GetElements()
		{
			return _elems;
		}


        /// <summary>
        /// Returns true as soon as one top-level element has Kind USER; an empty list gives false.
        /// Child elements are not inspected here.
        /// </summary>
        public bool IsInteractive()
        {
            bool ret = false;
      
            foreach (object obj in _elems)
            {
                if (((IElement) obj).Kind == ElementKind.USER)
                {
                    ret = true;
                    break;
                }     
            }
            return ret;
        }

        public virtual XmlDocument ConvertToXmlDom()
        {
			// Builds a fresh DOM on every call: an XML declaration, an 'elements' root, and one
			// child per element in the order they were added.
			XmlDocument dom = new XmlDocument();
            dom.AppendChild(dom.CreateXmlDeclaration("1.0", "windows-1251", null));
			XmlElement root = dom.CreateElement("elements");
			dom.AppendChild(root);
			foreach (IElement elem in _elems)
			{
				root.AppendChild(elem.ConvertToXmlElement(dom));
			}

			return dom;
		}

        internal static string _GenTmpName(string pfx, string sfx)
        {
            // The name is pfx plus the current tick count, a dot and sfx, inside TmpDir. For
            // example, pfx 'xls' and sfx 'xls' give xls<ticks>.xls.
            return Path.Combine(Config.TheInstance.TmpDir, pfx + DateTime.Now.Ticks.ToString() + "." + sfx);
        }

        internal string SaveAsHtml()
        {
            return SaveAsHtml(_GenTmpName("", "html"));
        }

        public string SaveAsHtml(string fname)
        {
            /// XML-структура формы
			XmlDocument xmldom = this.ConvertToXmlDom();
            /// XSL-преобразование формы (файл стиля)
			string xsl = this.Form;

            // Form is used as the XSL stylesheet path; DocumentFactory stores it as the form file
            // combined with the template directory.
            GenerateHTML(fname, xsl, xmldom);

            WriteSkeleton(fname);

            return fname;
        }

        public static void GenerateHTML(string fname, string fileStyle, XmlDocument xmldom)
        {
            // The output file is overwritten rather than appended to, and it is encoded with the
            // static Encoding shared by all documents.
            StreamWriter writer = new StreamWriter(fname, false, Encoding);

			XslCompiledTransform doTransform = new XslCompiledTransform();
			
			/// document() disabled, embedded scripts enabled
			XsltSettings xcfg = new XsltSettings(false, true);

			/// Compile XSLTScript, rloading any xsltt:include's and xsltt:import files too
			doTransform.Load(fileStyle, xcfg, new XmlUrlResolver());

			XmlTextWriter writHtml = new XmlTextWriter(writer);

		    /// Formatting the XML output
			writHtml.Formatting = Formatting.Indented;

			// The transform writes through an indented XmlTextWriter on that stream, and closing
			// the StreamWriter flushes the result to disk.
			doTransform.Transform(xmldom, null, writHtml);

			writer.Close();
        }

        public void WriteSkeleton(string fname)
        {
			// In skeleton mode only, the untransformed DOM is rebuilt and saved as the output name
			// plus '.skeleton'.
			if (Config.TheInstance.SkeletonMode)
			{
				_log.DebugFormat("Writing skeleton to file {0}", fname);
				StreamWriter writer = new StreamWriter(fname + ".skeleton", false, Document.Encoding);
				this.ConvertToXmlDom().Save(writer);
				writer.Close();
			}
        }
	}
}
