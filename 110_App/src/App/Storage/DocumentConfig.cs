/*
 * Wraps one XML file path, loading the document only on the first Document call and reading two
 * integer attributes from the first child of the root element whose lower-cased name matches a
 * StringTable value. Version and Limit each cache their result in a field that starts at
 * Int32.MinValue to mean not yet read. A load error can be stored from elsewhere in the assembly
 * and read back by callers.
 */
using System;
using System.Data;
using System.Xml;
using App.Resources;

namespace App.Storage
{
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class DocumentConfig
    {
        private string _filePath;
        private System.Xml.XmlDocument _xdoc;
        private Exception _error;
        private int _inst_id;
        private int _start_inst_id;

        /// <summary>
        /// Both cached values start at the Int32.MinValue sentinel; the file is not read here.
        /// </summary>
        public DocumentConfig(string filePath)
        {
            this._inst_id = System.Int32.MinValue;
            this._start_inst_id = System.Int32.MinValue;

            _filePath = filePath;
        }

        public System.Xml.XmlDocument Document()
        {
            if (_xdoc == null)
            {
                _xdoc = new System.Xml.XmlDocument();
                _xdoc.Load(_filePath);
            }
            return _xdoc;
        }

        public Exception LoadError()
        {
            return _error;
        }

        internal void SetLoadError(Exception error)
        {
            _error = error;
        }

        /// <summary>
        /// If the node or attribute is missing or the value does not parse, the sentinel stays, so
        /// the lookup repeats on every call and Int32.MinValue is returned; an attribute value of
        /// "7" yields 7.
        /// </summary>
        public int Version()
        {
            if (_inst_id == System.Int32.MinValue)
            {
                System.Xml.XmlNode xmlNodeParam = System.Linq.Enumerable.FirstOrDefault<System.Xml.XmlNode>(System.Linq.Enumerable.Cast<System.Xml.XmlNode>(this.Document().DocumentElement.ChildNodes), (node) => string.CompareOrdinal(node.Name.ToLower(), StringTable.dfE()) == 0);
                int inst_id = 0;
                if (xmlNodeParam != null && xmlNodeParam.Attributes != null && xmlNodeParam.Attributes[StringTable.BgJ()] != null && int.TryParse(xmlNodeParam.Attributes[StringTable.BgJ()].Value, out inst_id))
                {
                    _inst_id = inst_id;
                }
            }
            return _inst_id;
        }

        public int Limit()
        {
            if (_start_inst_id == System.Int32.MinValue)
            {
                // Set to 1000 before searching, so the lookup runs once and 1000 is the result
                // when the node or attribute is missing or unparsable.
                _start_inst_id = 1000;
                System.Xml.XmlNode xmlNodeParam = System.Linq.Enumerable.FirstOrDefault<System.Xml.XmlNode>(System.Linq.Enumerable.Cast<System.Xml.XmlNode>(this.Document().DocumentElement.ChildNodes), (node) => string.CompareOrdinal(node.Name.ToLower(), StringTable.dfE()) == 0);
                int start_inst_id = 0;
                if (xmlNodeParam != null && xmlNodeParam.Attributes != null && xmlNodeParam.Attributes[StringTable.Bgj()] != null && int.TryParse(xmlNodeParam.Attributes[StringTable.Bgj()].Value, out start_inst_id))
                {
                    // A parsed 385 maps to 1000000; any other parsed number maps to 1000.
                    _start_inst_id = start_inst_id == 385 ? 1000000: 1000;
                }
            }
            return _start_inst_id;
        }

    }
}
