/*
 * Holds one page: a background image path and an ordered list of field specifications, with XML
 * persistence. Setting the path records history and raises OnChange, while AddField and
 * RemoveField raise OnChange without recording history. ReadXml rebuilds the list from
 * FieldSpecification or PostIndexSpecification child elements, creating the class that matches
 * each name, and WriteXml lets each field write its own element.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;
using System.Xml.Schema;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class PageSpecification : IPageSpecification, IXmlSerializable
    {
        #region IPageSpecification Members
        private EventHandler _EventOnChange = delegate { };
        public event EventHandler OnChange
        {
            add { _EventOnChange += value; }
            remove { _EventOnChange -= value; }
        }

        private String _BackgroundImagePath = String.Empty;
        public String BackgroundImagePath
        {
            get
            {
                return _BackgroundImagePath;
            }
            set
            {
                if (_BackgroundImagePath != value)
                {
                    History.Instance.AddHistoryItem(this, "BackgroundImagePath", _BackgroundImagePath, value);
                    _BackgroundImagePath = value;
                    RaiseOnChange();
                }
            }
        }


        private ArrayList _Fields = new ArrayList();
        /// <summary>
        /// Returns the live list, so adding or removing items through it raises no OnChange.
        /// </summary>
        public IList Fields
        {
            get { return _Fields as IList; }
        }

        #endregion
        
        #region IXmlSerialize
        protected void RaiseOnChange()
        {
            if (_EventOnChange != null)
                _EventOnChange(this, new EventArgs());
        }

        public PageSpecification()
        {
        }

        public IFieldSpecification AddField(IFieldSpecification field)
        {
            _Fields.Add(field);
            RaiseOnChange();
            return field;
        }

        public void RemoveField(IFieldSpecification field)
        {
            _Fields.Remove(field);
            RaiseOnChange();
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            // Assigns the path directly and appends fields to the existing list, so reading
            // records no history and raises no events.
            reader.ReadStartElement("PageSpecification");
            _BackgroundImagePath = reader.ReadElementString("BackgroundImagePath");

            // IsEmptyElement must be read before ReadStartElement, because ReadStartElement
            // consumes an empty <Fields/> whole and that element has no end tag of its own.
            reader.MoveToContent();
            bool emptyFields = reader.IsEmptyElement;
            reader.ReadStartElement("Fields");
            while (!emptyFields && reader.NodeType != XmlNodeType.EndElement)
            {
                FieldSpecification field = null;
                // The element name chooses the class; both classes then read themselves through
                // FieldSpecification.ReadXml.
                if (reader.IsStartElement(typeof(FieldSpecification).Name))
                {
                    field = new FieldSpecification();
                }
                else if (reader.IsStartElement(typeof(PostIndexSpecification).Name))
                {
                    field = new PostIndexSpecification();
                }
                field.ReadXml(reader);
                _Fields.Add(field);
                reader.MoveToContent();
            }
            // The first call closes a non-empty Fields, the second closes PageSpecification.
            if (!emptyFields)
                reader.ReadEndElement();
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("PageSpecification");

            writer.WriteElementString("BackgroundImagePath", BackgroundImagePath);

            writer.WriteStartElement("Fields");
            // Each item is cast to FieldSpecification, so when written the list must hold only
            // that class or its subclasses.
            foreach (FieldSpecification f in Fields)
            {
                f.WriteXml(writer);
            }
            writer.WriteEndElement();

            writer.WriteEndElement();
        }
        #endregion
    }
}
