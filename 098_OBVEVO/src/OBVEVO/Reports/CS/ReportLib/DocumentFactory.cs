/*
 * Keeps one process-wide registry of document types and document metadata, and scans document
 * templates for the field keys they use. LoadDocumentMetainfo has to run before documents are
 * produced by id. It reads each "document" entry of meta-inf.xml in the template directory into a
 * DocumentMetaInfo and registers that id against Document. It then fills each entry's element ids
 * from an XML file named after its form. Produce creates instances by reflection, and Document's
 * id constructor looks the same metadata up again through GetMetaInfo. The key-scanning overloads
 * dispatch on the Engine string to Word, Open XML or Excel readers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace OBVEVO.Reports.CS.ReportLib 
{
    using DocumentFormat.OpenXml.Packaging;
    using DocumentFormat.OpenXml.Wordprocessing;
    using log4net;
    using Mvp.Xml.XInclude;
    using OBVEVO.Reports.CS.ReportLib.Model;

    /// <summary>
    /// Фабрика документов
    /// </summary>
    public sealed class DocumentFactory : IDocumentFactory
    {
        /// <summary>
        /// Журнал
        /// </summary>
        static ILog Log = LogManager.GetLogger("DocFactory");

        /// <summary>
        /// Файл с описанием документов
        /// </summary>
        private const string _metaFname = "meta-inf.xml";

        /// <summary>
        /// реестр документов
        /// </summary>
        private Hashtable _documents;

        /// <summary>
        /// Последовательность ключей документов
        /// </summary>
        private ArrayList _idLst;

        /// <summary>
        /// Метаинформация о документах
        /// </summary>
        private Hashtable _metaInfoLst;

        public void Reset()
        {
            // Replacing all three collections drops every registration and all metadata. _idLst
            // keeps load order, while the hashtables give lookup by id.
            _documents = new Hashtable();
            _idLst = new ArrayList();
            _metaInfoLst = new Hashtable();
        }

        /// <summary>
        /// Фабрика
        /// </summary>
        private DocumentFactory()
        {
            Reset();
        }

        /// <summary>
        /// Регистрируется документ в реестре
        /// </summary>
        /// <param name="key">ключ</param>
        /// <param name="documentType">класс документа</param>
        public void Register(string key, Type documentType)
        {
            // Assigning through the indexer replaces an earlier type for the same key instead of
            // throwing. Keys stay case-sensitive here, unlike ElementFactory, which lower-cases
            // them.
            _documents[key] = documentType;
        }

        /// <summary>
        /// The constructor is private, so this static field holds the only instance, created once
        /// when the type is initialised.
        /// </summary>
        public static readonly DocumentFactory TheInstance = new DocumentFactory();

        /// <summary>
        /// Список ключей документов
        /// </summary>
        public ArrayList DocumentIdList => _idLst;
        
        /// <summary>
        /// Фабричный метод. Производит экземпляр документа.
        /// </summary>
        /// <param name="key">ключ документа</param>
        public IDocument Produce(string key)
        {
            // Hashtable returns null for an unknown key; _CheckType logs that case and turns it
            // into an ApplicationException.
            Type type = (Type) _documents[key];
            _CheckType(type, key);

            // Needs a public parameterless constructor; for Document this gives an empty document
            // with default metadata.
            return (IDocument) Activator.CreateInstance(type);
        }

        public IDocument Produce(string key, object context)
        {
            Type type = (Type) _documents[key];
            _CheckType(type, key);
            
            // Passes the key and context to the (string, object) constructor, which for Document
            // reloads the metadata by that key.
            return (IDocument) Activator.CreateInstance(type, new object[] {key, context});
        }

        private void _CheckType(Type docType, string key)
        {
            if (docType == null) 
            {
                Config.Log.ErrorFormat("Request for non existing document '{0}'", key);
                throw new ApplicationException(String.Format("Document '{0}' not registered in factory", key));
            }
        }

        /// <summary>
        /// Загружается список документов и метаинформации
        /// </summary>
        public void LoadDocumentMetainfo()
        {
            LoadDocumentList();

            foreach (string docid in DocumentIdList)
            {
                LoadDocMetainfo(docid);
            }
        }

        /// <summary>
        /// Загружается метаинформация документов
        /// в реестр документов из файла meta-inf.xml.
        /// </summary>
        internal void LoadDocumentList()
        {
            Log.Debug("loading document list ...");

            string docPath = Path.Combine(Config.TheInstance.TplDir, _metaFname);

            // A missing list file throws NotFoundDocumentListException before anything is parsed
            // or registered.
            if (!File.Exists(docPath))
                throw new NotFoundDocumentListException(
					string.Format("Document list not found: file '{0}' don't exist", docPath)
					);
            
            // XIncludingReader expands XInclude directives while reading, so the document list may
            // be split across several included files.
            XmlReader xrdr = new XIncludingReader(new XmlTextReader(docPath));
            XmlDocument xdoc = new XmlDocument();
            xdoc.Load(xrdr);

            // для каждого элемента document считываются атрибуты
            foreach (XmlElement docElem in xdoc.GetElementsByTagName("document"))
            {
                DocumentMetaInfo meta = new DocumentMetaInfo();
                meta._id = docElem.GetAttribute("id");
                meta._name = docElem.GetAttribute("name");
                
                foreach (XmlNode metaElem in docElem.ChildNodes)
                {
                    string val = metaElem.InnerText.Trim();
                    // Child elements named form and blank become paths under TplDir, and engine is
                    // kept as written. Other children are ignored, and a missing one leaves the
                    // DocumentMetaInfo default (engine "WORD_XSLT", empty paths).
                    switch (metaElem.Name)
                    {
                        case "form": meta._form = Path.Combine(Config.TheInstance.TplDir, val);
                            break;
                        case "blank": meta._blank = Path.Combine(Config.TheInstance.TplDir, val);
                            break;
                        case "engine": meta._engine = val;
                            break;
                    }
                }
                AddMetaInfo(meta);
                // Every listed document maps to the plain Document type; a later Register call
                // with the same id can replace it.
                TheInstance.Register(meta._id, typeof(Document));
            }
        }

        /// <summary>
        /// Добавляется метаинформация о документе
        /// </summary>
        /// <param name="meta">метаинформация</param>
        public void AddMetaInfo(DocumentMetaInfo meta)
        {
            // The id goes into _idLst first; Hashtable.Add then throws ArgumentException on a
            // duplicate id. Because of that, a duplicate in meta-inf.xml, or loading twice without
            // Reset, stops the load with the id already listed.
            _idLst.Add(meta._id);
            _metaInfoLst.Add(meta._id, meta);
        }

        /// <summary>
        /// Возвращает метаинформацию о документе
        /// </summary>
        /// <param name="documentId">ключ документа</param>
        public DocumentMetaInfo GetMetaInfo(string documentId)
        {
            // Gives null for an id that was never loaded; Document's id constructor checks for
            // this.
            return (DocumentMetaInfo) _metaInfoLst[documentId];
        }

        internal void LoadDocMetainfo(string documentId)
        {
            // Element ids are appended, not replaced, so running this twice for one id lists every
            // id twice.
            DocumentMetaInfo meta = GetMetaInfo(documentId);

            // добавляется каждый id-элемент документа
            if (meta.Form != null && meta.Form.Length > 0)
            foreach (string id in GetDocumentElementKeys(documentId, meta.Form))
            {
                meta.AddElementId(id);
            }
        }

        public static ArrayList GetDocumentElementKeys(string documentId, string form)
        {
            ArrayList keys = new ArrayList();
            XmlDocument xdoc = new XmlDocument();
            
            // заполняются элемент-ключи
            string xmlfname = Path.Combine(
                    Path.GetDirectoryName(form),
                    Path.GetFileNameWithoutExtension(form) + ".xml"
					);
            
            Log.DebugFormat("document_id = '{0}'; elements file name = {1}; exists = {2}",
                documentId, xmlfname, File.Exists(xmlfname)
                );

            // A missing key file is not an error; the document just gets no element ids.
            if (File.Exists(xmlfname))
            {
                xdoc.Load(xmlfname);
                foreach (XmlElement idelem in xdoc.GetElementsByTagName("element"))
                {
                    // Lower-casing matches ElementFactory, which stores and looks up keys in lower
                    // case. An element without an id attribute adds an empty key.
                    string id = idelem.GetAttribute("id").ToLower();
                    
                    keys.Add(id);
                    
                    Log.DebugFormat("    * element id = '{0}'", id);                    
                }
            }
            return keys;
        }

        public static ArrayList GetDocumentElementKeys(IDocument doc)
        {
            // No field list is passed, so only keys are gathered.
            return GetDocumentElementKeys(doc, null);
        }

        public static ArrayList GetDocumentElementKeys(IDocument doc, ArrayList fields)
        {
            ArrayList keys = new ArrayList();
            List<CustomParam> customKeys = null;
            // The out parameters replace both locals; custom keys are discarded here.
            GetDocumentElementKeys(doc, fields, out keys, out customKeys);
            return keys;
        }

        public static void GetDocumentElementKeys(IDocument doc, 
                                                  ArrayList fields, 
                                                  out ArrayList keys,
                                                  out List<CustomParam> custom_keys)
        {
            Log.Debug("Scanning document for elements...");

            keys = new ArrayList();
            custom_keys = new List<CustomParam>();

            // Any other engine, including the default "WORD_XSLT", leaves both output lists empty.
            switch (doc.Engine)
            {
                case "WORD_DOC":
                    {
                        MSWordEditor editor = new MSWordEditor();
                        try
                        {
                            // Form and Blank are both scanned into the same keys and custom_keys
                            // lists. The field scan runs only when a fields list was supplied, and
                            // then with the flag set to true.
                            editor.ScanAllFields(doc.Form, keys, custom_keys, false);
                            editor.ScanAllFields(doc.Blank, keys, custom_keys, false);

                            if (fields != null)
                            {
                                editor.ScanFields(doc.Form, fields, true);
                                editor.ScanFields(doc.Blank, fields, true);
                            }
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Не удалось получить параметры документа.", ex);
                        }
                        finally
                        {
                            // Quit runs in finally, so the editor is released whether or not
                            // scanning threw. Failures reach the caller as ApplicationException
                            // with the original as inner exception.
                            editor.Quit();
                        }
                    }
                    break;
                case "DOCX":
                    {
                        // Only Blank is read. Its bytes are copied into an expandable MemoryStream
                        // because Open with editable true needs a writable stream; the file on
                        // disk is not touched.
                        byte[] byteArray1 = File.ReadAllBytes(doc.Blank);
                        using (MemoryStream memoryStream = new MemoryStream())
                        {
                            memoryStream.Write(byteArray1, 0, byteArray1.Length);
                            using (WordprocessingDocument wDoc =
                                WordprocessingDocument.Open(memoryStream, true))
                            {
                                var wordDocs = GetDocumentParam(wDoc, fields);
                                // keys is replaced by the list from GetDocumentParam, and
                                // custom_keys stays empty for this engine.
                                keys = wordDocs;
                            }
                        }
                    }
                    break;
                case "EXCEL_XLS":
                    {
                        MSExcelEditor editor = new MSExcelEditor();
                        try
                        {
                            // Only the Blank workbook is scanned; Form is not used for this
                            // engine.
                            editor.ScanCells(doc.Blank, keys, false);

                            if (fields != null)
                            {
                                editor.ScanCells(doc.Blank, fields, true);
                            }
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Не удалось получить параметры документа.", ex);
                        }
                        finally
                        {
                            editor.Quit();
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Gathers fields from the main body and every header and footer, both complex field codes
        /// and simple fields, and wraps each in a DocumentParam. It returns the distinct
        /// ParamAttributeChain names in order of first appearance. When fields is given, it appends
        /// each FullParamName not already in that list.
        /// </summary>
        private static ArrayList GetDocumentParam(WordprocessingDocument doc, ArrayList fields)
        {
            var documentParams = new List<DocumentParam>();

            if (doc == null)
            {
                return null;
            }

            // Обработка полей
            var simpleFieldList = doc.MainDocumentPart.RootElement.Descendants<FieldCode>().ToList();
            var simpleFieldList2 = doc.MainDocumentPart.RootElement.Descendants<SimpleField>().ToList();

            foreach (HeaderPart part in doc.MainDocumentPart.HeaderParts)
            {
                simpleFieldList.AddRange(part.RootElement.Descendants<FieldCode>());
                simpleFieldList2.AddRange(part.RootElement.Descendants<SimpleField>());
            }
            foreach (FooterPart part in doc.MainDocumentPart.FooterParts)
            {
                simpleFieldList.AddRange(part.RootElement.Descendants<FieldCode>());
                simpleFieldList2.AddRange(part.RootElement.Descendants<SimpleField>());
            }
            
            // собранные параметры конвертируем.
            documentParams.AddRange(
                simpleFieldList.ConvertAll(x => new DocumentParam(x)));
            documentParams.AddRange(
                simpleFieldList2.ConvertAll(x => new DocumentParam(x)));

            var wordDocs = new ArrayList();
            foreach (var param in documentParams)
            {
                // Deduplication: two fields with the same chain name produce one key, so three
                // fields named A, B, A give [A, B].
                if (!wordDocs.Contains(param.ParamAttributeChain.Name))
                {
                    wordDocs.Add(param.ParamAttributeChain.Name);
                }
                if (fields != null && !fields.Contains(param.FullParamName))
                {
                    fields.Add(param.FullParamName);
                }
            }

            return wordDocs;
        }
    }
}
