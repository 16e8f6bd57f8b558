/*
 * Keeps a list restricted to items of type L, reachable by position or by a string key matched
 * against each item's A() value, and round-trips the whole list through Base64-encoded XML. The
 * CollectionBase hooks reject any non-L value with an ArgumentException, so the typed members and
 * raw IList access follow the same rule. ToString and Deserialize are inverses: XML, then UTF-8
 * bytes, then Base64, and back again. On failure ToString yields null and Deserialize yields an
 * empty collection.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using log4net;
using App.Resources;

using Microsoft.VisualBasic.CompilerServices;


namespace App.Data4
{
    [ComVisible(true)]
    public class LicenseCollection : CollectionBase
    {

        /// <summary>
        /// The logger is keyed on typeof(L), not on this class, so ToString failures are logged
        /// under L's logger name.
        /// </summary>
        private static ILog Log = LogManager.GetLogger(typeof(L));

        public L this[int index]
        {
            get
            {
                return (L)List[index];
            }
            set
            {
                List[index] = value;
            }
        }

        /// <summary>
        /// Lookup by key is a linear scan in list order. With duplicate keys the getter returns the
        /// first match and the setter replaces only the first, so later duplicates can't be reached
        /// by name.
        /// </summary>
        public L this[string name]
        {
            get
            {
                IEnumerator enumerator = default;
                L item;
                try
                {
                    enumerator = List.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        item = (L)enumerator.Current;
                        // CompareString with false does a binary, case-sensitive comparison and
                        // treats null as an empty string, so a null name matches an item whose A()
                        // is empty.
                        if (Operators.CompareString(item.A(), name, false) == 0)
                        {
                            return item;
                        }
                    }
                }
                finally
                {
                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }
                // No match gives null, not an exception, so callers must check for null or call
                // ContainsName first.
                return null;
            }
            set
            {
                // Null is refused up front with a NullReferenceException. Without this check, an
                // empty list would skip the loop and the add would fail in OnValidate with an
                // ArgumentException instead.
                if (value == null)
                {
                    throw new NullReferenceException();
                }
                checked
                {
                    // For an empty list last is -1, so the loop body never runs and the value is
                    // appended; the setter therefore acts as insert-or-replace by key.
                    int last = List.Count - 1;
                    for (int i = 0; i <= last; i++)
                    {
                        if (Operators.CompareString(((L)List[i]).A(), value.A(), false) == 0)
                        {
                            List[i] = value;
                            return;
                        }
                    }
                    List.Add(value);
                }
            }
        }

        public int Add(L item)
        {
            return List.Add(item);
        }

        public int IndexOf(L item)
        {
            return List.IndexOf(item);
        }

        public void Insert(int index, L item)
        {
            List.Insert(index, item);
        }

        public void Remove(L item)
        {
            List.Remove(item);
        }

        public bool ContainsName(string name)
        {
            IEnumerator enumerator = default;
            try
            {
                enumerator = List.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    if (Operators.CompareString(((L)enumerator.Current).A(), name, false) == 0)
                    {
                        return true;
                    }
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            return false;
        }

        protected override void OnInsert(int index, object value)
        {
            if (!(value is L))
            {
                throw new ArgumentException(StringTable.auB(), StringTable.Oi());
            }
        }

        protected override void OnRemove(int index, object value)
        {
            if (!(value is L))
            {
                throw new ArgumentException(StringTable.auB(), StringTable.Oi());
            }
        }

        protected override void OnSet(int index, object oldValue, object newValue)
        {
            if (!(newValue is L))
            {
                throw new ArgumentException(StringTable.aub(), StringTable.auC());
            }
        }

        /// <summary>
        /// CollectionBase calls OnValidate before OnInsert, OnSet and OnRemove, so for a non-L
        /// value this exception is the one raised first.
        /// </summary>
        protected override void OnValidate(object value)
        {
            if (!(value is L))
            {
                throw new ArgumentException(StringTable.auB());
            }
        }

        /// <summary>
        /// Returns Base64 of the UTF-8 bytes of the XML text. For example, an XML string of 300
        /// ASCII characters becomes 300 bytes and then 400 Base64 characters. Any serializer error
        /// is logged and null is returned.
        /// </summary>
        public override string ToString()
        {
            string result;
            try
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(LicenseCollection));
                StringWriter stringWriter = new StringWriter();
                try
                {
                    xmlSerializer.Serialize(stringWriter, this);
                }
                finally
                {
                    // StringWriter.ToString still returns the buffered text after Close, so
                    // closing before reading loses nothing.
                    stringWriter.Close();
                }
                result = Convert.ToBase64String(Encoding.UTF8.GetBytes(stringWriter.ToString()));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var exception = ex;
                Log.Error(StringTable.aTp(), exception);
                ProjectData.ClearProjectError();
                result = null;
            }
            return result;
        }

        /// <summary>
        /// Bad Base64 or malformed XML is swallowed without logging and an empty collection is
        /// returned, so callers cannot tell invalid data apart from an empty list.
        /// </summary>
        public static LicenseCollection Deserialize(string data)
        {
            LicenseCollection result;
            try
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(LicenseCollection));
                StringReader stringReader = new StringReader(Encoding.UTF8.GetString(Convert.FromBase64String(data)));
                try
                {
                    result = (LicenseCollection)xmlSerializer.Deserialize(stringReader);
                }
                finally
                {
                    stringReader.Close();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = new LicenseCollection();
                ProjectData.ClearProjectError();
            }
            return result;
        }
    }
}
