/*
 * Describes one printable field: colour, font, height range, alignment, enabled state, and its
 * normal and extra line locations. Each tracked setter ignores an unchanged value, records the old
 * and new value with the History singleton under a property name string, stores the value, then
 * raises OnChange. Clone deep-copies the two locations. ReadXml and WriteXml persist the field
 * under an element named after its runtime type, and PageSpecification uses that name to choose
 * the class when reading.
 */
using System;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Drawing;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class FieldSpecification : FieldLocation, IFieldSpecification, IXmlSerializable
    {
        /// <summary>
        /// Starts as an empty delegate, so RaiseOnChanged can invoke it with no subscribers and
        /// without a null check.
        /// </summary>
        private EventHandler _EventOnChange = delegate { };
        public event EventHandler OnChange
        {
            add { _EventOnChange += value; }
            remove { _EventOnChange -= value; }
        }


        private Color _Color = Color.Red;
        public Color Color
        {
            get { return _Color; }
            set
            {
                if (_Color != value)
                {
                    // The string must equal the property name, because HistoryItem.RollBack finds
                    // the property by this string and assigns the old value through this setter.
                    // That assignment raises OnChange again but is not re-recorded while History
                    // is rolling back.
                    History.Instance.AddHistoryItem(this, "Color", _Color, value);
                    _Color = value;
                    RaiseOnChanged();
                }
            }
        }

        private FieldContentAlignment _Align;
        public FieldContentAlignment Align
        {
            get { return _Align; }
            set
            {
                if (_Align != value)
                {
                    
                    // Align is saved as a byte and read back with byte.Parse, so its enum values
                    // must fit 0 to 255.
                    History.Instance.AddHistoryItem(this, "Align", _Align, value);
                    _Align = value;
                    RaiseOnChanged();
                }
            }
        }

        private Int32 _ExpectedCountOfChars = 0;
        public Int32 ExpectedCountOfChars
        {
            get { return _ExpectedCountOfChars; }
            set
            {
                if (_ExpectedCountOfChars != value)
                {

                    History.Instance.AddHistoryItem(this, "ExpectedCountOfChars", _ExpectedCountOfChars, value);
                    _ExpectedCountOfChars = value;
                    RaiseOnChanged();
                }
            }
        }


        private Single _MaxFontHeight;
        public Single MaxFontHeight
        {
            get { return _MaxFontHeight; }
            set
            {
                if (_MaxFontHeight != value)
                {
                    History.Instance.AddHistoryItem(this, "MaxFontHeight", _MaxFontHeight, value);
                    _MaxFontHeight = value;
                    RaiseOnChanged();
                }
            }
        }

        private Single _MinFontHeight;
        public Single MinFontHeight
        {
            get { return _MinFontHeight; }
            set
            {
                if (_MinFontHeight != value)
                {
                    History.Instance.AddHistoryItem(this, "MinFontHeight", _MinFontHeight, value);
                    _MinFontHeight = value;
                    RaiseOnChanged();
                }
            }
        }

        private String _FontName = String.Empty;
        public String FontName
        {
            get { return _FontName; }
            set
            {
                if (_FontName != value)
                {
                    History.Instance.AddHistoryItem(this, "FontName", _FontName, value);
                    _FontName = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _Bold;
        public Boolean Bold
        {
            get { return _Bold; }
            set
            {
                if (_Bold != value)
                {
                    History.Instance.AddHistoryItem(this, "Bold", _Bold, value);
                    _Bold = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _Italic;
        public Boolean Italic
        {
            get { return _Italic; }
            set
            {
                if (_Italic != value)
                {
                    History.Instance.AddHistoryItem(this, "Italic", _Italic, value);
                    _Italic = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _TryNormal;
        public Boolean TryNormal
        {
            get { return _TryNormal; }
            set
            {
                if (_TryNormal != value)
                {
                    History.Instance.AddHistoryItem(this, "TryNormal", _TryNormal, value);
                    _TryNormal = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _Enabled;
        public Boolean Enabled
        {
            get { return _Enabled; }
            set
            {
                if (_Enabled != value)
                {
                    History.Instance.AddHistoryItem(this, "Enabled", _Enabled, value);
                    _Enabled = value;
                    RaiseOnChanged();
                }
            }
        }

        private string _Name = string.Empty;
        public string Name
        {
            get { return _Name; }
            set
            {
                if (_Name != value)
                {
                    History.Instance.AddHistoryItem(this, "Name", _Name, value);
                    _Name = value;
                    RaiseOnChanged();
                }
            }
        }

        private Boolean _IsCloned;
        public Boolean IsCloned
        {
            get { return _IsCloned; }
            // Unlike the other properties, this setter records no history and raises no OnChange.
            set { _IsCloned = value; }
        }

        public FieldSpecification()
        {

        }


        /// <summary>
        /// MemberwiseClone copies every field, including the OnChange delegate, so the copy starts
        /// with the same subscribers. The two locations are then replaced by their own clones, so
        /// moving a line in the copy leaves the source's lines where they are.
        /// </summary>
        public IFieldSpecification Clone()
        {
            IFieldSpecification fs = new FieldSpecification();
            fs = MemberwiseClone() as IFieldSpecification;
            fs.NormalLocation = NormalLocation.Clone();
            fs.ExtraLocation = ExtraLocation.Clone();
            fs.IsCloned = true;
            return fs;
        }

        private void RaiseOnChanged()
        {
            _EventOnChange(this, new EventArgs());
        }

        /// <summary>
        /// Returns the name, so converting a field to text shows its Name.
        /// </summary>
        public override string ToString()
        {
            return _Name;
        }

        #region IXmlSerialize


        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Expects the element order WriteXml produces and assigns backing fields directly, so
        /// loading records no history and raises no OnChange. The first nine values are required:
        /// ReadElementString throws on a missing element, and Parse throws on bad text.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            reader.ReadStartElement(this.GetType().Name);

            // Colour is stored as a signed ARGB integer; the default Color.Red is written as
            // -65536 (0xFFFF0000) and rebuilt by Color.FromArgb.
            _Color = Color.FromArgb(int.Parse(reader.ReadElementString("Color")));
            _Name = reader.ReadElementString("Name");
            // An Align element in this position is consumed and its value dropped; the alignment
            // that is kept is the one read near the end.
            if (reader.IsStartElement("Align"))
            {
                reader.ReadElementString("Align");
            }
            _FontName = reader.ReadElementString("FontName");
            _Bold = bool.Parse(reader.ReadElementString("Bold"));
            _Italic = bool.Parse(reader.ReadElementString("Italic"));
            // Floats are written with ToString and read with float.Parse, both in the current
            // culture, so the decimal separator in the file follows that culture.
            _MaxFontHeight = float.Parse(reader.ReadElementString("MaxFontHeight"));
            _MinFontHeight = float.Parse(reader.ReadElementString("MinFontHeight"));
            _Enabled = bool.Parse(reader.ReadElementString("Enabled"));

            // Each location block is optional because WriteXml omits a location with no lines.
            // Lines are appended to the existing location, which is empty on a new field.
            // TextLocation.ReadXml reads up to the closing tag itself, so this loop normally runs
            // once before ReadEndElement consumes the wrapper's end tag.
            if (reader.IsStartElement("NormalLocation"))
            {
                reader.ReadStartElement("NormalLocation");
                while (reader.NodeType != XmlNodeType.EndElement)
                {
                    _NormalLocation.ReadXml(reader);
                    reader.MoveToContent();
                }
                reader.ReadEndElement();
            }

            if (reader.IsStartElement("ExtraLocation"))
            {
                reader.ReadStartElement("ExtraLocation");
                while (reader.NodeType != XmlNodeType.EndElement)
                {
                    _ExtraLocation.ReadXml(reader);
                    reader.MoveToContent();
                }
                reader.ReadEndElement();
            }

            // These three values fall back to defaults when the element is absent or its text
            // fails to parse. For example, if the field's end tag directly follows the locations,
            // the result is false, Left and 0.
            _IsCloned = this.SafeGetValue(() => bool.Parse(reader.ReadElementString("IsCloned")), () => false);
            _Align = this.SafeGetValue(() =>(FieldContentAlignment)byte.Parse(reader.ReadElementString("Align")),()=>FieldContentAlignment.Left);
            _ExpectedCountOfChars = this.SafeGetValue(() => int.Parse(reader.ReadElementString("ExpectedCountOfChars")), () => 0);
            // Closes the element that was opened under the runtime type name.
            reader.ReadEndElement();
        }

        /// <summary>
        /// Runs tryGet and returns its value; any exception is swallowed and replaced by
        /// getDefaultValue's result.
        /// </summary>
        T SafeGetValue<T>(Func<T> tryGet, Func<T> getDefaultValue)
        {
            try
            {
                return tryGet();
            }
            catch
            {
                return getDefaultValue();
            }
        }

        /// <summary>
        /// Writes in the order ReadXml expects. Because the element name is the runtime type name,
        /// a PostIndexSpecification is written under that name and read back as that class.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement(this.GetType().Name);

            writer.WriteElementString("Color", Color.ToArgb().ToString());
            writer.WriteElementString("Name", Name);
            writer.WriteElementString("FontName", FontName);
            writer.WriteElementString("Bold", Bold.ToString());
            writer.WriteElementString("Italic", Italic.ToString());
            writer.WriteElementString("MaxFontHeight", MaxFontHeight.ToString());
            writer.WriteElementString("MinFontHeight", MinFontHeight.ToString());
            writer.WriteElementString("Enabled", Enabled.ToString());

            // Empty locations are omitted, and ReadXml treats a missing block as no lines.
            if (_NormalLocation.Lines.Count != 0)
            {
                writer.WriteStartElement("NormalLocation");
                _NormalLocation.WriteXml(writer);
                writer.WriteEndElement();
            }

            if (_ExtraLocation.Lines.Count != 0)
            {
                writer.WriteStartElement("ExtraLocation");
                _ExtraLocation.WriteXml(writer);
                writer.WriteEndElement();
            }

            writer.WriteElementString("IsCloned", IsCloned.ToString());
            // Written as its numeric byte value, not its name.
            writer.WriteElementString("Align", ((Byte)Align).ToString());
            writer.WriteElementString("ExpectedCountOfChars", ExpectedCountOfChars.ToString());


            writer.WriteEndElement();
        }
        #endregion
    }
}
