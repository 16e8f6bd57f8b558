/*
 * Stores settings as child elements of a single root element in an XML file under the user's
 * ApplicationData folder. Initialize must run first: it loads the file, or if loading fails,
 * creates and saves a new document with only a declaration and an empty root. GetPropertyValues
 * reads each setting's text from the element named after it. SetPropertyValues writes every value
 * that has serialized text and saves the whole file on each call.
 */
using System;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml;
using App.Resources;

namespace AmaCore
{
    [ComVisible(true)]
    public class XmlSettingsProvider : SettingsProvider
    {
        private XmlDocument xmlDocument;

        public XmlSettingsProvider()
        {
        }

        public override string ApplicationName
        {
            get { return System.Windows.Forms.Application.ProductName; }
            // Assignments are ignored.
            set { }
        }

        public static string GetSettingsFilePath()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.nJ());
        }

        public override void Initialize(string name, NameValueCollection col)
        {
            // The name argument is ignored; the base class is initialized with a table string
            // instead.
            base.Initialize(StringTable.nj(), col);
            this.xmlDocument = new XmlDocument();
            // A null resolver stops loading from fetching external resources such as DTDs.
            this.xmlDocument.XmlResolver = null;
            if (!Directory.Exists(Path.GetDirectoryName(GetSettingsFilePath())))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(GetSettingsFilePath()));
            }

            try
            {
                xmlDocument.Load(GetSettingsFilePath());
            }
            catch (Exception)
            {
                // Any load failure, whether a missing or malformed file, overwrites the file with
                // the empty document.
                xmlDocument = new XmlDocument();
                xmlDocument.XmlResolver = null;
                var declaration = xmlDocument.CreateXmlDeclaration(StringTable.nK(), StringTable.nk(), string.Empty);
                xmlDocument.AppendChild(declaration);
                var root = xmlDocument.CreateElement(StringTable.nL());
                xmlDocument.AppendChild(root);
                this.xmlDocument.Save(GetSettingsFilePath());
            }
        }

        public override SettingsPropertyValueCollection GetPropertyValues(SettingsContext context, SettingsPropertyCollection col)
        {
            SettingsPropertyValueCollection values = new SettingsPropertyValueCollection();

            foreach (SettingsProperty setting in col)
            {
                var value = new SettingsPropertyValue(setting);
                // setting.Name is used as an XPath relative to the root; if no element matches,
                // the serialized value stays null.
                XmlNode node = this.xmlDocument.DocumentElement.SelectSingleNode(setting.Name);
                string serializedValue = null;

                if (node != null)
                {
                    serializedValue = node.InnerText;
                }

                value.IsDirty = false;
                value.SerializedValue = serializedValue;
                values.Add(value);
            }

            return values;
        }

        public override void SetPropertyValues(SettingsContext context, SettingsPropertyValueCollection valueCol)
        {
            foreach (SettingsPropertyValue setting in valueCol)
            {
                // A null serialized value is skipped, so an existing element keeps its old text.
                if (setting.SerializedValue != null)
                {
                    XmlNode node = this.xmlDocument.DocumentElement.SelectSingleNode(setting.Name);

                    if (node == null)
                    {
                        node = this.xmlDocument.CreateElement(setting.Name);
                    }

                    node.InnerText = setting.SerializedValue.ToString();
                    // AppendChild moves an element that already exists to the end of the root, so
                    // element order follows the most recent write.
                    this.xmlDocument.DocumentElement.AppendChild(node);
                }
            }

            this.xmlDocument.Save(GetSettingsFilePath());
        }
    }
}
