/*
 * Base for keyed configuration values that render themselves to XML. Each one keeps its current
 * data, an owner and a fallback captured from the initial value. Load replaces string data from
 * text and leaves data of other types alone.
 */
using System;
using System.Xml;
using App.Appointments;

namespace App.Elements
{
    public abstract class ConfigElement : IRecordAccessor
    {
        private string key;

        private object data;
        private object owner;
        private object fallbackValue;
        public string GetKey() { return key; }
        public object  GetData() { return data; }
        public void SetData(object value) { data = value; }
        public object GetOwner() { return owner; }
        public void SetOwner(object value) { owner = value; }
        public object FallbackValue
        {
            get { return fallbackValue; }
            set { fallbackValue = value; }
        }

        public ConfigElement() {}

        public ConfigElement(string key, object value)
        {
            this.key = key;
            data = value;
            fallbackValue = value;
            // Type.Missing marks that no owner was given.
            owner = Type.Missing;
        }

        public ConfigElement(string key, object value, object owner)
        {
            this.key = key;
            data = value;
            fallbackValue = value;
            this.owner = owner;
        }

        public void Load(string text)
        {
            // Non-null data of any type other than string is never overwritten by text.
            if (GetData() != null && (GetData().GetType() != typeof(string)))
            {
                return;
            }

            // Blank or whitespace text restores the fallback, or an empty string when the fallback
            // is null. Any other text is stored trimmed, so " y " becomes "y".
            if (string.IsNullOrWhiteSpace(text))
            {
                SetData(FallbackValue ?? string.Empty);
            }
            else
            {
                SetData(text.Trim());
            }
        }

        public abstract XmlElement ToXml(XmlDocument document);
    }
}
