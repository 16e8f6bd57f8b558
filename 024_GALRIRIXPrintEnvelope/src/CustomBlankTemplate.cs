/*
 * Holds a user-defined blank template: its type, name, size in whole units and an ordered list of
 * page specifications. Edits raise OnChange, and TypeBlank, Width and Height changes are also
 * recorded in the shared History singleton. The template serializes itself as Name, Width, Height,
 * Pages and TypeBlank, and ReadXml depends on that fixed element order.
 */
using System;
using System.Collections;
using System.Xml;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Resources;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Интерфейс шаблона бланка
	/// </summary>
	public interface ICustomBlank
	{
		event EventHandler OnChange;
		ETypeBlank TypeBlank
		{
			get;
			set;
		}
		string Name
		{
			get;
			set;
		}
		int Width
		{
			get;
			set;
		}
		int Height
		{
			get;
			set;
		}
		IList Pages
		{
			get;
		}
		/// <summary>
		/// Returns the same page it was given.
		/// </summary>
		CustomBlank.IPageSpecification AddPage(CustomBlank.IPageSpecification page);
        void RemovePage(CustomBlank.IPageSpecification page);
	}

	/// <summary>
	/// Шаблон бланка
	/// </summary>
    public class CustomBlankTemplate : ICustomBlank, IXmlSerializable
    {
        private ETypeBlank _TypeBlank;
        private string _Name = string.Empty;
        private int _Width = 100;
        private int _Height = 100;
        /// <summary>
        /// Holds PageSpecification objects in display order.
        /// </summary>
        private ArrayList _Pages = new ArrayList();

        public event EventHandler OnChange;

        /// <summary>
        /// Unlike Width and Height, history and OnChange fire on every assignment, even of an
        /// unchanged value.
        /// </summary>
        public ETypeBlank TypeBlank
        {
            get { return _TypeBlank; }
            set {
                CustomBlank.History.Instance.AddHistoryItem(this, "TypeBlank", _TypeBlank, value);
                _TypeBlank = value; RaiseOnChange();
            }
        }

        /// <summary>
        /// Name changes record no history and raise no OnChange.
        /// </summary>
        public string Name
        {
            get { return _Name; }
            set { if (_Name != value) { _Name = value; } }
        }

        public int Width
        {
            get { return _Width; }
            set { if (_Width != value) {
                // History is recorded before assignment, so it receives the old and the new value.
                CustomBlank.History.Instance.AddHistoryItem(this, "Width", _Width, value);
                _Width = value; RaiseOnChange(); } }
        }

        public int Height
        {
            get { return _Height; }
            set { if (_Height != value) {
                CustomBlank.History.Instance.AddHistoryItem(this, "Height", _Height, value);
                _Height = value; RaiseOnChange(); } }
        }

        public IList Pages
        {
            get { return _Pages; }
        }

		public CustomBlankTemplate()
		{
		}

		/// <summary>
		/// Duplicates are not checked; the same page can be added twice.
		/// </summary>
		public CustomBlank.IPageSpecification AddPage(CustomBlank.IPageSpecification page)
		{
			_Pages.Add(page);
			RaiseOnChange();
			return page;
		}

		/// <summary>
		/// Removes only the first match, does nothing if the page is absent, and raises OnChange
		/// either way.
		/// </summary>
		public void RemovePage(CustomBlank.IPageSpecification page)
		{
			_Pages.Remove(page);
			RaiseOnChange();
		}

		protected void RaiseOnChange()
		{
			if (OnChange != null)
				OnChange(this, new EventArgs());
		}

		#region IXmlSerializable Members

		/// <summary>
		/// Returning null is the usual IXmlSerializable convention.
		/// </summary>
		public XmlSchema GetSchema()
		{
			return null;
		}

		/// <summary>
		/// Десериализация xml в объект
		/// </summary>
		public void ReadXml(XmlReader reader)
		{
			// Steps from the wrapper element into its first child before reading the fixed
			// sequence.
			reader.Read();
			_Name = reader.ReadElementString("Name");
			// int.Parse throws on a missing or non-numeric value, which stops the load.
			_Width = int.Parse(reader.ReadElementString("Width"));
			_Height = int.Parse(reader.ReadElementString("Height"));
            reader.ReadStartElement("Pages");
            // Each page reads its own subtree; MoveToContent skips whitespace so the EndElement
            // test sees </Pages>.
            while (reader.NodeType != XmlNodeType.EndElement)
			{
				CustomBlank.PageSpecification page = new CustomBlank.PageSpecification();
				page.ReadXml(reader);
				_Pages.Add(page);
				reader.MoveToContent();
			}
			reader.ReadEndElement();
			try
			{
				// Files with no TypeBlank element fall back to a guess from the page count: two
				// pages mean a notice (Notify), anything else an envelope (Letter).
				_TypeBlank = (ETypeBlank)int.Parse(reader.ReadElementString("TypeBlank"));
			}
			catch
			{
				// The catch also covers a TypeBlank value that is present but not numeric.
				_TypeBlank = (_Pages.Count == 2) ? ETypeBlank.Notify : ETypeBlank.Letter;
			}
		}

		/// <summary>
		/// Сериализация объекта в формат xml
		/// </summary>
		public void WriteXml(XmlWriter writer)
		{
			// Order must match ReadXml exactly.
			writer.WriteElementString("Name", Name);
			writer.WriteElementString("Width", Width.ToString());
			writer.WriteElementString("Height", Height.ToString());
            writer.WriteStartElement("Pages");
            // Each entry is cast to PageSpecification.
            foreach (CustomBlank.PageSpecification ps in Pages)
            {
                ps.WriteXml(writer);
            }				
			writer.WriteEndElement();
			// Written as the enum's integer value, which ReadXml parses back.
			writer.WriteElementString("TypeBlank", ((int)TypeBlank).ToString());
		}

		#endregion
		public override string ToString()
		{
			return Name;
		}
	}
}
