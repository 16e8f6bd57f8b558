/*
 * Keeps the application's registry of document descriptions. LoadMetaInf reads a descriptor file
 * in the template directory, creates a DocumentInfo for each listed document and binds its name to
 * XmlReport. Reset then fills each document's field names from a metadata file beside its source
 * path, and Lookup and Make build report objects for a bound name. The static extraction methods
 * read which data sources and field names a template uses, dispatching on the document's format.
 * DocumentInfo holds the description itself and exposes its fields through getter methods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using App.Adapters;
using App.Appointments;
using App.Resources;
using Documents;
using DocumentFormat.OpenXml.Packaging;
using log4net;
using Mvp.Xml.XInclude;

namespace App.Elements
{
    public sealed class DocumentLoader : IResolver
    {
        public static readonly DocumentLoader Instance = new DocumentLoader();

        private const string MetaInfFileName = "meta-inf.xml";
        /// <summary>
        /// Name-to-Type bindings used by Lookup and Make.
        /// </summary>
        private Hashtable types;
        /// <summary>
        /// Document names in registration order; Reset iterates this list.
        /// </summary>
        private ArrayList names;
        /// <summary>
        /// Name-to-DocumentInfo map read by Find.
        /// </summary>
        private Hashtable documents;
        private static ILog log = LogManager.GetLogger(StringTable.dIM());

        /// <summary>
        /// Replaces all three collections, discarding every binding and every registered document.
        /// </summary>
        public void Initialize()
        {
            types = new Hashtable();
            names = new ArrayList();
            documents = new Hashtable();
        }

        private DocumentLoader()
        {
            Initialize();
        }

        public void Bind(string key, Type type)
        {
            types[key] = type;
        }

        public IComNode Lookup(string key)
        {
            // A missing key yields a null Type from the Hashtable, and EnsureType turns that into
            // a logged ApplicationException.
            var type = (Type)types[key];
            EnsureType(type, key);
            return (IComNode)Activator.CreateInstance(type);
        }

        public IComNode Make(string key, object data)
        {
            var type = (Type)types[key];
            EnsureType(type, key);
            // The bound type needs a (string, object) constructor; for XmlReport this is the one
            // that copies the registered DocumentInfo.
            return (IComNode)Activator.CreateInstance(type, key, data);
        }

        private void EnsureType(Type type, string key)
        {
            if (type == null)
            {
                AppSettings2.Logger.ErrorFormat(StringTable.dIf(), key);
                throw new ApplicationException(string.Format(StringTable.dIG(), key));
            }
        }

        public void Reset()
        {
            // Nothing is cleared here. Calling Reset twice without Initialize re-attaches the same
            // names, and Hashtable.Add then throws ArgumentException.
            LoadMetaInf();
            foreach (string name in DocumentNames)
            {
                LoadDocumentFieldNames(name);
            }
        }

        internal void LoadMetaInf()
        {
            log.Debug(StringTable.dIg());
            var metaInfPath = Path.Combine(AppSettings2.Instance.TemplateDirectory, StringTable.dIH());

            if (!File.Exists(metaInfPath))
            {
                throw new ConfigurationException(string.Format(StringTable.dIh(), metaInfPath));
            }

            // XIncludingReader merges XInclude references while the descriptor is read, so
            // included content counts as part of it.
            var reader = new XIncludingReader(new XmlTextReader(metaInfPath));
            XmlDocument metaInf = new XmlDocument();
            metaInf.Load(reader);
            foreach (XmlElement element in metaInf.GetElementsByTagName(StringTable.bkX()))
            {
                DocumentInfo info = new DocumentInfo();
                // GetAttribute returns an empty string for a missing attribute, and the document
                // is then registered under that empty name.
                info.Name = element.GetAttribute(StringTable.BEB());
                info.Title = element.GetAttribute(StringTable.Ks());
                foreach (XmlNode child in element.ChildNodes)
                {
                    string value = child.InnerText.Trim();
                    // Children with other element names are ignored, and missing ones leave the
                    // DocumentInfo defaults. The two paths are resolved against TemplateDirectory,
                    // and the format is kept as written.
                    switch (child.Name)
                    {
                        case var @case when @case == StringTable.dII():
                            info.SourcePath = Path.Combine(AppSettings2.Instance.TemplateDirectory, value);
                            break;
                        case var case1 when case1 == StringTable.dIi():
                            info.TemplatePath = Path.Combine(AppSettings2.Instance.TemplateDirectory, value);
                            break;
                        case var case2 when case2 == StringTable.dIJ():
                            info.Format = value;
                            break;
                    }
                }

                // A name repeated in the descriptor makes Attach throw, which stops the load part
                // way through.
                Attach(info);
                Instance.Bind(info.Name, typeof(XmlReport));
            }
        }

        internal void LoadDocumentFieldNames(string key)
        {
            // Only called with names from DocumentNames, so Find returns a registered entry.
            DocumentInfo info = Find(key);
            foreach (string name in ReadMetadataNames(key, info.GetPrefix()))
            {
                info.AddFieldName(name);
            }
        }

        public static ArrayList ReadMetadataNames(string key, string path)
        {
            ArrayList result = new ArrayList();
            XmlDocument metadata = new XmlDocument();
            // The metadata file sits beside the source file, with the same base name and the
            // StringTable.Cai() suffix in place of the extension. For example, "dir/report.ext"
            // becomes "dir/report" followed by that suffix.
            var metadataPath = Path.Combine(Path.GetDirectoryName(path),
                Path.GetFileNameWithoutExtension(path) + StringTable.Cai());
            log.DebugFormat(StringTable.dIj(), key, metadataPath, File.Exists(metadataPath));
            // A missing metadata file is not an error; the result is simply empty.
            if (File.Exists(metadataPath))
            {
                metadata.Load(metadataPath);
                foreach (var node in metadata.GetElementsByTagName(StringTable.dIK()))
                {
                    // Names are lowercased to match TypeRegistry, which lowercases keys in both
                    // Bind and Resolve.
                    string name = ((XmlElement)node).GetAttribute(StringTable.BEB()).ToLower();
                    result.Add(name);
                    log.DebugFormat(StringTable.dIk(), name);
                }
            }

            return result;
        }

        public static ArrayList ReadFields(IComNode document)
        {
            return ReadFieldNames(document, null);
        }

        /// <summary>
        /// Only the source list is returned; the parameter list is filled and then discarded.
        /// </summary>
        public static ArrayList ReadFieldNames(IComNode document, ArrayList fieldNames)
        {
            ArrayList sources = new ArrayList();
            List<ReportParameter> parameters = null;
            ExtractFields(document, fieldNames, out sources, out parameters);
            return sources;
        }


        public static void ExtractFields(IComNode document, ArrayList fieldNames, out ArrayList sources,
            out List<ReportParameter> parameters)
        {
            log.Debug(StringTable.dIL());
            sources = new ArrayList();
            parameters = new List<ReportParameter>();
            // A format that matches none of the three cases leaves both lists empty.
            switch (document.GetCode())
            {
                case var case1 when case1 == StringTable.CaF():
                {
                    WordSession session = new WordSession();
                    try
                    {
                        // Both the SourcePath and TemplatePath files are read, and field names are
                        // collected only after the sources and parameters.
                        session.AddPairsFromFile(document.GetPrefix(), sources, parameters, false);
                        session.AddPairsFromFile(document.GetHint(), sources, parameters, false);
                        if (fieldNames != null)
                        {
                            session.AddNamesFromFile(document.GetPrefix(), fieldNames, true);
                            session.AddNamesFromFile(document.GetHint(), fieldNames, true);
                        }
                    }
                    catch (Exception e)
                    {
                        // Any failure is wrapped in one ApplicationException, and the finally
                        // block still calls Clear.
                        throw new ApplicationException(StringTable.dIl(), e);
                    }
                    finally
                    {
                        session.Clear();
                    }

                    break;
                }
                case var case2 when case2 == StringTable.Cag():
                {
                    var bytes = File.ReadAllBytes(document.GetHint());
                    // The bytes are copied into an expandable MemoryStream, so the package can be
                    // opened as editable while the file on disk stays untouched. Parameters stay
                    // empty for this format.
                    using (MemoryStream stream = new MemoryStream())
                    {
                        stream.Write(bytes, 0, bytes.Length);
                        using (WordprocessingDocument wordDocument = WordprocessingDocument.Open(stream, true))
                        {
                            // Replaces the list created above with the distinct source names found
                            // in the package.
                            sources = ReadWordFields(wordDocument, fieldNames);
                        }
                    }

                    break;
                }
                case var case3 when case3 == StringTable.Caf():
                {
                    DocumentManager manager = new DocumentManager();
                    try
                    {
                        // Only the TemplatePath file is read for this format.
                        manager.AddItemsFromFile(document.GetHint(), sources, false);
                        if (fieldNames != null)
                        {
                            manager.AddItemsFromFile(document.GetHint(), fieldNames, true);
                        }
                    }
                    catch (Exception e)
                    {
                        throw new ApplicationException(StringTable.dIl(), e);
                    }
                    finally
                    {
                        manager.Clear();
                    }

                    break;
                }
            }
        }

        private static ArrayList ReadWordFields(WordprocessingDocument wordDocument, ArrayList fieldNames)
        {
            // A null package yields null rather than an empty list.
            if (wordDocument == null)
            {
                return null;
            }

            var placeholders = new List<FieldPlaceholder>();

            var fieldCodes =
                wordDocument.MainDocumentPart.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.FieldCode>().ToList();
            var simpleFields = wordDocument.MainDocumentPart.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.SimpleField>()
                .ToList();

            // Fields in headers and footers count as well as those in the body. All complex field
            // codes come first and then all simple fields, each group in body, header, footer
            // order.
            foreach (HeaderPart header in wordDocument.MainDocumentPart.HeaderParts)
            {
                fieldCodes.AddRange(header.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.FieldCode>());
                simpleFields.AddRange(header.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.SimpleField>());
            }

            foreach (FooterPart footer in wordDocument.MainDocumentPart.FooterParts)
            {
                fieldCodes.AddRange(footer.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.FieldCode>());
                simpleFields.AddRange(footer.RootElement.Descendants<DocumentFormat.OpenXml.Wordprocessing.SimpleField>());
            }

            placeholders.AddRange(fieldCodes.ConvertAll(code => new FieldPlaceholder(code))); //конвертация списка тегов на плейсхолдеры
            placeholders.AddRange(simpleFields.ConvertAll(field => new FieldPlaceholder(field))); //конвертация списка тегов на плейсхолдеры

            ArrayList sourceTypes = new ArrayList();
            foreach (FieldPlaceholder placeholder in placeholders)
            {
                // ArrayList.Contains compares strings by value, so each source name appears once,
                // in first-seen order.
                if (!sourceTypes.Contains(placeholder.GetSource()
                        .GetName()))// добавление в список типов БД, в которых есть запрашиваемые поля
                {
                    sourceTypes.Add(placeholder.GetSource().GetName());
                }

                // Placeholder names are appended to the caller's list without duplicates, and
                // names already in it are kept.
                if (fieldNames != null && !fieldNames.Contains(placeholder.GetName()))
                {
                    fieldNames.Add(placeholder.GetName()); // список плейсхолдеров 
                }
            }

            return sourceTypes;
        }


        public void Attach(DocumentInfo info)
        {
            // The name is listed before Hashtable.Add runs, so a duplicate name leaves an entry in
            // the list that the map rejected.
            names.Add(info.Name);
            documents.Add(info.Name, info);
        }

        public DocumentInfo Find(string key)
        {
            // Returns null for an unregistered key.
            return (DocumentInfo)documents[key];
        }

        public ArrayList DocumentNames
        {
            get { return names; }
        }
    }

    public class DocumentInfo : INamedItems
    {
        protected internal const string DocumentPrefix = "DOC\t\t";

        protected internal string Name = StringTable.dIm();

        protected internal string Title = StringTable.dIN();

        protected internal string Format = StringTable.dId();

        protected internal string TemplatePath = StringTable.ao();

        protected internal string SourcePath = StringTable.ao();

        protected internal string Suffix = StringTable.ao();

        /// <summary>
        /// The document's field names, filled by LoadDocumentFieldNames and resolved into parts by
        /// XmlReport.
        /// </summary>
        protected internal ArrayList FieldNames;

        public string GetName() { return Name; }
        public string GetDisplayName() { return Title; }
        public string GetCode() { return Format; }
        public string GetPrefix() { return SourcePath; }
        public string GetHint() { return TemplatePath; }
        public ArrayList GetItems() { return FieldNames; }

        /// <summary>
        /// Internal, so only code in this assembly can construct a description, either directly or
        /// through a derived class.
        /// </summary>
        internal DocumentInfo()
        {
            FieldNames = new ArrayList();
        }

        internal void AddFieldName(string name)
        {
            FieldNames.Add(name);
        }

        protected static ILog Log = LogManager.GetLogger(StringTable.asG());
    }
}
