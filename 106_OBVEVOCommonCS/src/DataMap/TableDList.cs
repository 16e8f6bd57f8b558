/*
 * Describes database tables and their columns as linked lists, for building SQL text and SqlClient
 * parameters. Creating a TableDList pushes it onto the front of a DatabaseDescription's table
 * chain, and creating a UFieldD or a key subclass appends it to the given table's field chain.
 * Declaration order therefore fixes field order, while table lookup sees the newest table first.
 * Tables may name a parent, which ContainTable and GetTables walk. Fields are enumerated through
 * FieldDEnumerator, KFieldD.FindFirst picks the first key field, and tables and fields write their
 * links through ISerializable.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Collections;
using System.Runtime.Serialization;

namespace OBVEVO.Common.CS.DataMap
{

	[Serializable]
	public abstract class ITableD : ISerializable
	{
		public abstract ITableD Parent { get; }
		public abstract string Name { get; }
		public abstract string LName { get; }
		public abstract string Description { get; }
		public abstract IEnumerable Fields { get; }
		public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

		public bool ContainTable(string TName)
		{
			// Walks this table and then each parent up the chain; names are compared with
			// case-sensitive string equality.
			for(ITableD p = this;p!=null;p=p.Parent)
				if(TName == p.Name)
					return true;
			return false;
		}

		public void GetTables(Hashtable TableNames)
		{
			// The existence check matters because Hashtable.Add throws on a duplicate key when a
			// name repeats along the chain.
			for(ITableD p = this;p!=null;p=p.Parent)
				if(!TableNames.ContainsKey(p.Name))
					TableNames.Add(p.Name,p.Name);
		}
	}

	[Serializable]
    public class UFieldD : ISerializable
    {
        /// <summary>
        /// Set by TableDList.Add. It stays null for a field made with the parameterless
        /// constructor, and FullName then throws.
        /// </summary>
        internal ITableD _table;
        internal UFieldD _next;
        private string _SourceColumn;
        private string _ParameterName;
        private SqlDbType _dbType;
        private int _size;
        protected string _Description = "";

        public UFieldD()
        {
        }

        public UFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size)
        {
            // The field joins the list before its properties are set. The parameter name is the
            // column with "@" prefixed, e.g. Id gives @Id.
            list.Add(this);
            this._SourceColumn = _SourceColumn;
            _ParameterName = "@" + _SourceColumn;
            this._dbType = _dbType;
            this._size = _size;
        }

        public UFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size, string description)
        {
            list.Add(this);
            this._SourceColumn = _SourceColumn;
            _ParameterName = "@" + _SourceColumn;
            this._dbType = _dbType;
            this._size = _size;
            _Description = description;
        }

        public UFieldD(TableDList list, string _SourceColumn, string _ParameterName, SqlDbType _dbType, int _size)
        {
            list.Add(this);
            this._SourceColumn = _SourceColumn;
            this._ParameterName = _ParameterName;
            this._dbType = _dbType;
            this._size = _size;
        }

        public string Name
        {
            get { return _SourceColumn; }
        }

        public string FullName
        {
            get { return _table.Name + "." + _SourceColumn; }
        }


        public string ParameterName
        {
            get { return _ParameterName; }
        }

        public string Description
        {
            get { return _Description; }
        }
        public SqlDbType DbType
        {
            get { return _dbType; }
        }
        public int Size
        {
            get { return _size; }
        }

        public SqlParameter SqlParameter
        {
            // A new SqlParameter on every read, with the column as its source column.
            get { return new System.Data.SqlClient.SqlParameter(_ParameterName, _dbType, _size, _SourceColumn); }
        }

        public void AppendParameterEquation(StringBuilder text)
        {
            // Appends e.g. Id=@Id for a column Id with the default parameter name.
            text.Append(Name).Append("=").Append(ParameterName);
        }

        public ITableD Table { get { return _table; } }

        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("_SourceColumn", _SourceColumn);
            info.AddValue("_ParameterName", _ParameterName);
            // Type and size are written as strings; the reading constructor converts them back
            // with Enum.Parse and GetInt32.
            info.AddValue("_dbType", _dbType.ToString());
            info.AddValue("_size", _size.ToString());
            info.AddValue("_Description", _Description);
            // The link to the next field and the table are written as object references, so
            // serializing one field also writes the rest of its chain and its table.
            info.AddValue("_next", _next);
            info.AddValue("_table", _table);
        }

        protected UFieldD(SerializationInfo info, StreamingContext context)
        {
            _SourceColumn = info.GetString("_SourceColumn");
            _ParameterName = info.GetString("_ParameterName");
			_dbType = (System.Data.SqlDbType)Enum.Parse(typeof(System.Data.SqlDbType),info.GetString("_dbType"));
            _size = info.GetInt32("_size");
            _Description = info.GetString("_Description");
            _next = (UFieldD)info.GetValue("_next", typeof(UFieldD));
            _table = (ITableD)info.GetValue("_table", typeof(ITableD));
        }
    }

    /// <summary>
    /// Starts before the first field: the first MoveNext moves to _first, and each later one
    /// follows _next until it reaches null. Reset returns to before the first field.
    /// </summary>
    public class FieldDEnumerator : IEnumerator
    {
        private UFieldD _first;
        private UFieldD _cur;

        public FieldDEnumerator(UFieldD _first)
        {
            this._first = _first;
            _cur = null;
        }

        public object Current { get { return _cur; } }

        public void Reset()
        {
            _cur = null;
        }

        public bool MoveNext()
        {
            _cur = (_cur == null) ? _first : _cur._next;
            return _cur != null;
        }
    }

    public class DatabaseDescription
    {
        internal TableDList _first;

        public TableDList FindTableByName(string name)
        {
            // Tables are kept newest first, so if two share a name the one created last is
            // returned.
            for (TableDList p = _first; p != null; p = p._next)
                if (p.Name == name)
                    return p;
            return null;
        }
    }

	[Serializable]
    public class TableDList : ITableD, System.Collections.IEnumerable
    {
        private UFieldD _first;
        private UFieldD _last;
        private TableDList _parent;
        internal TableDList _next;
        private string _Name;
        private string _ObjectName;
        private string _LName;

        public TableDList(DatabaseDescription dbd, TableDList _parent, string _Name, string _LName, string _OName)
        {
            this._Name = _Name;
            this._LName = _LName;
            this._parent = _parent;
            this._ObjectName = _OName;
            // Prepends this table to the database's chain.
            _next = dbd._first;
            dbd._first = this;
        }

        public void Add(UFieldD map)
        {
            // Appends at the tail in constant time: _first is set only for the first field, the
            // old tail links to the new one, and the field records its table.
            if (_first == null) _first = map;
            map._next = null;
            map._table = this;
            if (_last != null)
                _last._next = map;
            _last = map;
        }

        public void Add(object obj)
        {
            // Same as the typed overload after a cast, which throws InvalidCastException for
            // anything that is not a UFieldD.
            UFieldD map = (UFieldD)obj;
            if (_first == null) _first = map;
            map._next = null;
            map._table = this;
            if (_last != null)
                _last._next = map;
            _last = map;
        }

        public override ITableD Parent
        {
            get { return _parent; }
        }
        public override string Name
        {
            get { return _Name; }
        }
        public override string Description
        {
            get { return _ObjectName; }
        }

        public override string LName 
        {
			get { return _LName; }
        }

        public override IEnumerable Fields
        {
			// The table is its own field sequence.
			get { return this; }
        }

        public IEnumerator GetEnumerator()
        {
            return new FieldDEnumerator(_first);
        }

        public UFieldD FindFieldByName(string name)
        {
            // Linear scan; the first field with that column name, or null.
            foreach (UFieldD map in this)
                if (map.Name == name)
                    return map;
            return null;
        }

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
            // The table-chain link _next is not written, so a deserialized table is not linked
            // into any DatabaseDescription.
            info.AddValue("_parent", _parent);
            info.AddValue("_Name", _Name);
            info.AddValue("_LName", _LName);
            info.AddValue("_ObjectName", _ObjectName);
            info.AddValue("_last", _last);
            info.AddValue("_first", _first);
		}

        /// <summary>
        /// The names, the parent and the first and last fields are read back here.
        /// </summary>
        protected TableDList(SerializationInfo info, StreamingContext context)
        {
            _Name = info.GetString("_Name");
            _LName = info.GetString("_LName");
            _ObjectName = info.GetString("_ObjectName");
            _parent = (TableDList)info.GetValue("_parent", typeof(TableDList));
            _first = (UFieldD)info.GetValue("_first", typeof(UFieldD));
            _last = (UFieldD)info.GetValue("_last", typeof(UFieldD));
        }
    }

    // Ключевые поля
    [Serializable]
    public class KFieldD : UFieldD
    {
        public KFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size)
            : base(list, _SourceColumn, _dbType, _size)
        {
        }

        static public KFieldD FindFirst(IEnumerable e)
        {
            // Matches KFieldD and any subclass, including PKGuidFieldD and PFKGuidFieldD, and
            // returns the first in field order. Every item of e must be a UFieldD, or the foreach
            // cast throws.
            Type kType = typeof(KFieldD);
            foreach (UFieldD map in e)
            {
                Type mType = map.GetType();
                if (mType.IsSubclassOf(kType) || kType == mType)
                    return (KFieldD)map;
            }
            return null;
        }

        protected KFieldD(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    [Serializable]
    public class PKGuidFieldD : KFieldD
    {
        /// <summary>
        /// A Guid key column, stored as UniqueIdentifier with size 16.
        /// </summary>
        public PKGuidFieldD(TableDList list, string _SourceColumn)
            : base(list, _SourceColumn, SqlDbType.UniqueIdentifier, 16)
        {
        }

        protected PKGuidFieldD(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    // Внешние ключевые поля
    [Serializable]
    public class PFKGuidFieldD : PKGuidFieldD, ForeignKey
    {
        /// <summary>
        /// The table this foreign key points to.
        /// </summary>
        private ITableD _link_to;

        public ITableD LinkTo { get { return _link_to; } }

        public PFKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description)
            : base(list, _SourceColumn)
        {
            _Description = description;
            _link_to = link_to;
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Stored under "link_to" and restored as a TableDList.
            info.AddValue("link_to", _link_to);
        }

        protected PFKGuidFieldD(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            _link_to = (TableDList)info.GetValue("link_to", typeof(TableDList));
        }
    }
}
