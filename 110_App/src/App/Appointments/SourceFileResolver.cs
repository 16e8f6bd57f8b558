/*
 * Given an import file path, returns either that path or the path of a rewritten temporary copy.
 * ResolveSourcePath reads the version with ReadVersion. Only for versions 6.300 to 6.399 does it
 * load the file with ReadFragmentDocument, pass the document to e.A and save it to a new temp file
 * with WriteDocument. Every member is static and the only shared state is the logger. Both readers
 * open the file as an XML fragment, so input with several top-level elements is accepted.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Collections.Generic;
using App.Data4;
using App.Resources;

namespace App.Appointments
{
    internal class SourceFileResolver
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(SourceFileResolver));

        public SourceFileResolver()
        {
        }

        /// <summary>
        /// Returns the temp path only when the version matches and the rewrite succeeds. A missing
        /// file or any other version returns the argument unchanged, not the resolved full path.
        /// For example, 6.350 yields a temp path, while 6.250 or 7.310 yields path.
        /// </summary>
        public static string ResolveSourcePath(string path)
        {
            string fullPath = path;
            if (!System.IO.Path.IsPathRooted(path))
            {
                fullPath = System.IO.Path.GetFullPath(path);
            }

            if (System.IO.File.Exists(path))
            {
                string tempFolder = System.IO.Path.GetTempPath();
                string nameFormat = StringTable.BJa();
                System.Guid tempId = System.Guid.NewGuid();
                // A new GUID per call gives each call its own file name in the temp folder.
                string tempPath = System.IO.Path.Combine(tempFolder, string.Format(nameFormat, tempId.ToString(StringTable.aee())));
                try
                {
                    System.Version version = ReadVersion(fullPath);
                    if (version != null && version.Major == 6 && version.Minor >= 300 && version.Minor < 400)
                    {
                        XmlDocument document = ReadFragmentDocument(fullPath);
                        e.A(document);
                        WriteDocument(document, tempPath);
                        return tempPath;
                    }
                }
                catch (Exception ex)
                {
                    // Any failure while reading, transforming or writing is logged first. The
                    // partly written temp file is then deleted on a best-effort basis, and a
                    // failed delete is ignored. Finally `throw;` rethrows the original exception
                    // with its stack trace intact.
                    log.Error(StringTable.BJB(), ex);
                    if (System.IO.File.Exists(tempPath))
                    {
                        try
                        {
                            System.IO.File.Delete(tempPath);
                        }
                        catch (Exception)
                        {
                        }
                    }

                    throw;
                }
            }

            return path;
        }

        private static XmlReader OpenFragmentReader(string path)
        {
            // Fragment conformance lets the reader accept several top-level elements instead of
            // requiring a single root.
            XmlReaderSettings settings = new System.Xml.XmlReaderSettings() { ConformanceLevel = System.Xml.ConformanceLevel.Fragment };
            return XmlReader.Create(path, settings);
        }

        /// <summary>
        /// Builds the DOM by hand because a document needs a single root. A wrapper element becomes
        /// the document element, and each top-level element of the fragment ends up beneath it.
        /// Only elements with their attributes and text nodes are copied; comments, CDATA,
        /// whitespace and processing instructions are not.
        /// </summary>
        private static XmlDocument ReadFragmentDocument(string path)
        {
            XmlReader reader = OpenFragmentReader(path);
            checked
            {
                XmlDocument result;
                try
                {
                    XmlDocument document = new System.Xml.XmlDocument();
                    document.AppendChild(document.CreateElement(StringTable.BJb()));
                    // Holds elements whose end tag has not been read yet. The top of the stack is
                    // the current parent, and an empty stack means the wrapper element.
                    Stack<XmlNode> openNodes = new System.Collections.Generic.Stack<XmlNode>();
                    while (reader.Read())
                    {
                        if (reader.NodeType == System.Xml.XmlNodeType.Element)
                        {
                            XmlNode parent = openNodes.Any() ? openNodes.Peek() : document.FirstChild;
                            XmlNode element = document.CreateElement(reader.Name);
                            if (reader.HasAttributes)
                            {
                                int lastIndex = reader.AttributeCount - 1;
                                for (int index = 0; index <= lastIndex; index++)
                                {
                                    // Each attribute is copied by name and value. MoveToElement
                                    // then returns the reader to the element, so IsEmptyElement
                                    // below refers to the element and not to the last attribute.
                                    reader.MoveToAttribute(index);
                                    XmlAttribute attribute = document.CreateAttribute(reader.Name);
                                    attribute.Value = reader.Value;
                                    element.Attributes.Append(attribute);
                                }

                                reader.MoveToElement();
                            }

                            // An element is attached to its parent only when it closes, so its
                            // children are complete first. An empty element such as <x/> raises no
                            // end-tag event, so it is popped and attached at once.
                            openNodes.Push(element);
                            if (reader.IsEmptyElement)
                            {
                                openNodes.Pop();
                                parent.AppendChild(element);
                            }
                        }
                        else if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
                        {
                            XmlNode closed = openNodes.Pop();
                            ((openNodes.Any() ? openNodes.Peek() : document.FirstChild)).AppendChild(closed);
                        }
                        else if (reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            // Each text run is appended as a text node, so child elements already
                            // attached to the element are kept.
                            openNodes.Peek().AppendChild(document.CreateTextNode(reader.Value));
                        }
                    }

                    result = document;
                }
                finally
                {
                    if (reader != null)
                    {
                        reader.Dispose();
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Scans for the first element whose name matches the string-table name, using a
        /// case-sensitive comparison, and parses its first attribute as a Version. For example,
        /// "6.310" gives Major 6 and Minor 310. Returns null when no such element exists or the
        /// text does not parse.
        /// </summary>
        private static Version ReadVersion(string path)
        {
            XmlReader reader = OpenFragmentReader(path);
            try
            {
                while (reader.Read())
                {
                    if (reader.NodeType == System.Xml.XmlNodeType.Element && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(reader.Name, StringTable.BbK(), false) == 0)
                    {
                        string text = reader.GetAttribute(0);
                        Version version = null;
                        System.Version.TryParse(text, out version);
                        return version;
                    }
                }
            }
            finally
            {
                if (reader != null)
                {
                    reader.Dispose();
                }
            }

            return null;
        }

        /// <summary>
        /// Writes only the children of the wrapper element, so the output holds the fragment's own
        /// top-level elements without the wrapper. The output is indented and encoded as UTF-8.
        /// </summary>
        private static void WriteDocument(XmlDocument document, string path)
        {
            XmlTextWriter writer = new System.Xml.XmlTextWriter(path, System.Text.Encoding.UTF8);
            try
            {
                writer.Formatting = System.Xml.Formatting.Indented;
                document.FirstChild.WriteContentTo(writer);
            }
            finally
            {
                if (writer != null)
                {
                    writer.Dispose();
                }
            }
        }
    }
}
