// Stand-in for 1C:Enterprise 7.7 (see Application.cs): catalog objects (Справочник.X), enumeration
// values and the metadata of enumerations, with the members the callers use.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace V1CEnterprise
{
    /// <summary>A catalog object: a cursor over the catalog's items, or a value pointing at one item.</summary>
    [ComVisible(true)]
    public class Reference
    {
        private readonly CatalogData _catalog;
        private ItemData _current;
        private List<ItemData> _selection;
        private int _position;
        private DateTime _date = DateTime.MaxValue;

        internal Reference(CatalogData catalog, ItemData current)
        {
            _catalog = catalog;
            _current = current;
        }

        public string Code { get { return _current == null ? "" : _current.Code; } }
        public string Description { get { return _current == null ? "" : _current.Description; } }

        public object Parent
        {
            get { return new Reference(_catalog, _current == null ? null : _catalog.Items.FirstOrDefault(i => i.Code == _current.ParentCode)); }
        }

        public double IsGroup() { return _current != null && _current.IsGroup ? 1d : 0d; }
        public double Selected() { return _current != null ? 1d : 0d; }

        /// <summary>Opens a selection of all items; GetItem walks it.</summary>
        public double SelectItems(object hierarchy)
        {
            _selection = new List<ItemData>(_catalog.Items);
            _position = -1;
            return _selection.Count > 0 ? 1d : 0d;
        }

        public double GetItem(object flag)
        {
            if (_selection == null || _position + 1 >= _selection.Count) return 0d;
            _current = _selection[++_position];
            return 1d;
        }

        public double FindByCode(object code, object searchMode)
        {
            string wanted = Convert.ToString(code).Trim();
            ItemData found = _catalog.Items.FirstOrDefault(i => i.Code.Trim() == wanted);
            if (found == null) return 0d;
            _current = found;
            return 1d;
        }

        /// <summary>Sets the date at which periodic attributes are read.</summary>
        public DateTime UseDate(object date, object flag)
        {
            _date = Convert.ToDateTime(date);
            return _date;
        }

        public object GetAttrib(string name)
        {
            string type;
            if (!_catalog.AttributeTypes.TryGetValue(name, out type))
                throw new COMException("Поле агрегатного объекта не обнаружено (" + name + ")");
            AttributeValue value = _current == null ? null : _current.Values
                .Where(v => v.Name == name && (v.Date == null || v.Date <= _date))
                .OrderBy(v => v.Date ?? DateTime.MinValue).LastOrDefault();
            return _catalog.Base.Value(type, value == null ? "" : value.Text);
        }
    }

    /// <summary>A value of an enumeration; the empty value has number 0.</summary>
    [ComVisible(true)]
    public class EnumValue
    {
        private readonly EnumData _enum;
        private readonly EnumValueData _value;

        internal EnumValue(EnumData owner, EnumValueData value)
        {
            _enum = owner;
            _value = value;
        }

        public string Identifier() { return _value == null ? "" : _value.Id; }
        public double Number() { return _value == null ? 0d : _value.Number; }
        public string Kind() { return _enum.Name; }
    }

    /// <summary>The configuration's metadata, as EvalExpr("metadata") returns it.</summary>
    [ComVisible(true)]
    public class Metadata
    {
        private readonly InfoBase _base;
        internal Metadata(InfoBase infoBase) { _base = infoBase; }

        public object Enum(object identifier)
        {
            if (identifier is string)
                return new MetadataEnum(_base.Enum((string)identifier));
            return new MetadataEnum(_base.Enums.Values.ElementAt(Convert.ToInt32(identifier) - 1));
        }
    }

    /// <summary>An enumeration's metadata: Value() is the number of values, Value(n) the n-th (from 1) or the one with that identifier.</summary>
    [ComVisible(true)]
    public class MetadataEnum
    {
        private readonly EnumData _enum;
        internal MetadataEnum(EnumData data) { _enum = data; }

        public string Identifier { get { return _enum.Name; } }
        public string Description { get { return ""; } }
        public string Present() { return _enum.Name; }

        public object Value() { return (double)_enum.Values.Count; }

        public object Value(object index)
        {
            EnumValueData v = index is string
                ? _enum.Values.FirstOrDefault(x => x.Id == (string)index)
                : _enum.Values.ElementAtOrDefault(Convert.ToInt32(index) - 1);
            if (v == null) throw new COMException("Значение перечисления не найдено: " + index);
            return new MetadataEnumValue(v);
        }
    }

    [ComVisible(true)]
    public class MetadataEnumValue
    {
        private readonly EnumValueData _value;
        internal MetadataEnumValue(EnumValueData value) { _value = value; }

        public string Identifier { get { return _value.Id; } }
        public string Description { get { return _value.Description; } }
        public string Present() { return _value.Present; }
    }
}
