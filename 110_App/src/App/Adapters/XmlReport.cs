/*
 * Builds a report from a registered document description. The key constructor copies a
 * DocumentInfo from DocumentLoader, and LoadParts resolves each field name through TypeRegistry
 * into a hierarchy node kept in Parts. ToXml collects the parts' XML under one root. AddFieldName
 * runs that document through the XSL stylesheet at SourcePath into an output file, and SaveToTemp
 * does the same for a generated temp path. SaveDebugXml also dumps the raw XML when skeleton mode
 * is on.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Xml.Xsl;
using App.Appointments;
using App.Elements;
using App.Resources;

namespace App.Adapters
{
    public class XmlReport : DocumentInfo, IComNode, INamedItems
    {
        protected ArrayList Parts;

        protected object Data = Type.Missing;

        public object Sheet
        {
            get { return Data; }
        }

        public XmlReport()
        {
            InitParts();
        }

        public XmlReport(object data)
        {
            Data = data;
            InitParts();
        }

        public XmlReport(string key, object data)
        {
            Data = data;
            var info = DocumentLoader.Instance.Find(key);
            if (info == null)
            {
                throw new ApplicationException(string.Format(StringTable.EPK(), key));
            }

            Name = info.Name;
            Title = info.Title;
            Format = info.Format;
            SourcePath = info.SourcePath;
            TemplatePath = info.TemplatePath;
            Suffix = info.Suffix;
            // FieldNames is shared by reference with the registered DocumentInfo, so names added
            // later through either object are seen by both.
            FieldNames = info.FieldNames;
            InitParts();
        }

        private void InitParts()
        {
            Parts = new ArrayList();
            LoadParts();
        }

        protected virtual void LoadParts()
        {
            var unknownFields = new ArrayList();

            // The default and data constructors keep the empty list created by the DocumentInfo
            // constructor, so they create no parts.
            foreach (string fieldName in GetItems())
            {
                try
                {
                    // For an unbound name, Activator.CreateInstance receives a null type and
                    // throws ArgumentNullException. Such names are skipped and collected, and any
                    // other exception propagates.
                    AddPart(TypeRegistry.Instance.Resolve(fieldName));
                }
                catch (ArgumentNullException)
                {
                    unknownFields.Add(fieldName);
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void AddPart(IHierarchyNode part)
        {
            Parts.Add(part);
        }

        public ICollection GetChildren()
        {
            return Parts;
        }

        public bool IsEmpty()
        {
            // Returns true as soon as one part is in ToggleState.On, and false when none is or
            // Parts is empty.
            bool found = false;
            foreach (var part in Parts)
            {
                if (((IHierarchyNode)part).GetMode() == ToggleState.On)
                {
                    found = true;
                    break;
                }
            }

            return found;
        }

        public virtual XmlDocument ToXml()
        {
            XmlDocument document = new XmlDocument();
            document.AppendChild(document.CreateXmlDeclaration(StringTable.nK(), StringTable.EPk(), null));
            XmlElement root = document.CreateElement(StringTable.EPL());
            document.AppendChild(root);
            foreach (var part in Parts)
            {
                root.AppendChild(((IHierarchyNode)part).ToXml(document));
            }

            return document;
        }

        internal static string CreateTempPath(string prefix, string extension)
        {
            // The path is TempDirectory plus the prefix, the current tick count, the
            // StringTable.BJ() string and the extension. TempDirectory must be set, because
            // Path.Combine rejects null.
            return Path.Combine(AppSettings2.Instance.TempDirectory,
                prefix + DateTime.Now.Ticks.ToString() + StringTable.BJ() + extension);
        }

        internal string SaveToTemp()
        {
            return AddFieldName(CreateTempPath(StringTable.ao(), StringTable.bJd()));
        }

        /// <summary>
        /// The new modifier hides DocumentInfo.AddFieldName, so a call through a DocumentInfo
        /// reference adds a field name instead of rendering.
        /// </summary>
        public new string AddFieldName(string path)
        {
            XmlDocument document = ToXml();
            TransformToFile(path, GetPrefix(), document);
            SaveDebugXml(path);
            return path;
        }

        public static void TransformToFile(string outputPath, string stylesheetPath, XmlDocument document)
        {
            // The output file is created or truncated before the stylesheet loads, so a failing
            // Load leaves it empty.
            using (var writer = new StreamWriter(outputPath, false, FileEncoding))
            {
                var transform = new XslCompiledTransform();
                transform.Load(stylesheetPath);
                using (XmlTextWriter xmlWriter = new XmlTextWriter(writer))
                {
                    xmlWriter.Formatting = Formatting.Indented;
                    transform.Transform(document, null, xmlWriter);
                }

                writer.Close();
            }
        }

        public void SaveDebugXml(string path)
        {
            if (AppSettings2.Instance.SkeletonMode) //debug
            {
                Log.DebugFormat(StringTable.EPl(), path);
                var writer = new StreamWriter(path + StringTable.EPM(), false, FileEncoding);
                ToXml().Save(writer);
                writer.Close();
            }
        }

        public static System.Text.Encoding FileEncoding = System.Text.Encoding.Default;
    }
}
