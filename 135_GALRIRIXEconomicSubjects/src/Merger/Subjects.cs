/*
 * Field specifiers that let a merge table read and write single values of a subject as strings.
 * The address specifiers hand a specifier to the AChildFieldSpecifier base and, through GetChild,
 * pick an address object out of the parent. SimpleDateTimeFieldSpecifier works through reflection
 * on a named member, and CustomFieldSpecifier works on a named custom field. SubTypeFieldSpecifier
 * walks a path of TreeChild nodes through nested properties and list elements, filling null spots
 * with copies of placeholder values, and builds a TextBox editor shaped by a FormatTextBox.
 * FormatTextBox also holds one lazily created ValidationContext that every SubTypeFieldSpecifier
 * shares.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Merger;
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Subjects.Merger
{
	/// <summary>
	/// —пецификатор адреса из родительского объекта
	/// </summary>
	public class AddressFieldSpecifier : AChildFieldSpecifier
	{
		/// <summary>
		/// ѕараметризованный конструктор спецификатора объекта адреса из родительского объекта
		/// </summary>
		public AddressFieldSpecifier(IFieldSpecifier spec): base("Адрес", spec)
		{
		}
		/// <summary>
		/// Casts the parent first to ISubject and then to IPostAddressed, so the parent must
		/// implement both or an InvalidCastException follows.
		/// </summary>
		public override object GetChild(object o)
		{
			ISubject d = (ISubject)o;
			return ((IPostAddressed)d).Address;
		}

	}

	/// <summary>
	/// —пецификатор юридинского адреса из родительского объекта
	/// </summary>
	public class AddressLegalFieldSpecifier : AChildFieldSpecifier
	{
		/// <summary>
		/// ѕараметризованный конструктор спецификатора юридинского адреса из родительского объекта
		/// </summary>
		public AddressLegalFieldSpecifier(IFieldSpecifier spec) : base("Адрес", spec)
		{

		}
		/// <summary>
		/// Needs an IFullAddressed parent and returns its legal address, while
		/// AddressRealFieldSpecifier returns the real address of the same kind of object.
		/// </summary>
		public override object GetChild(object o)
		{
		  IFullAddressed d = (IFullAddressed)o;
		  return d.LegalAddress;
		}
	}

	/// <summary>
	/// —пецификатор фактинского адреса из родительского объекта
	/// </summary>
	public class AddressRealFieldSpecifier : AChildFieldSpecifier
	{
		/// <summary>
		/// ѕараметризованный конструктор спецификатора юридического адреса из родительского объекта
		/// </summary>
		public AddressRealFieldSpecifier(IFieldSpecifier spec) : base("Адрес", spec)
		{

		}
		/// <summary>
		/// Uses the same label and cast as the legal-address specifier and differs only in
		/// returning RealAddress.
		/// </summary>
		public override object GetChild(object o)
		{
			IFullAddressed d = (IFullAddressed)o;
			return d.RealAddress;
		}
	}

	/// <summary>
	/// —пецификатор объекта даты записи в базе данных
	/// </summary>
	public class SimpleDateTimeFieldSpecifier : IFieldSpecifier
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mReadableGroupName;
        /// <summary>
        /// Readable group name of entry field
        /// </summary>
        public string ReadableGroupName { [DebuggerStepThrough] get { return mReadableGroupName; } [DebuggerStepThrough] private set { mReadableGroupName = value; } }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mReadableName;
        /// <summary>
        /// Readable name of entry field
        /// </summary>
        public string ReadableName { [DebuggerStepThrough] get { return mReadableName; } [DebuggerStepThrough] private set { mReadableName = value; } }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mName;
        /// <summary>
        /// Name of the property or field holding the date
        /// </summary>
        public string Name { [DebuggerStepThrough] get { return mName; } [DebuggerStepThrough] private set { mName = value; } }

        /// <summary>
        /// ѕараметризованный конструктор спецификатора объекта даты записи в базе данных
        /// </summary>
        public SimpleDateTimeFieldSpecifier(string rgn,
            string rn, string n)
        {
            ReadableGroupName = rgn;
            ReadableName = rn;
            Name = n;
        }
        public bool CanBeEditedInPlace
        {
            get
            {
                return true;
            }
        }
        /// <summary>
        /// Gives a plain TextBox with no length or format limits, since the date text is checked
        /// only when SetValue parses it.
        /// </summary>
        public Control CreateEditor()
        {
            return new TextBox();
        }

        /// <summary>
        /// Looks for a public property called Name first and falls back to a public field of that
        /// name. If neither member exists, or the value is null, the call ends in an exception.
        /// </summary>
        public string GetValue(object o)
        {
            Type t = o.GetType();
            System.Reflection.PropertyInfo propertyInfo = t.GetProperty(Name);
            if (propertyInfo != null)
                return propertyInfo.GetValue(o, null).ToString();
            else
            {
                System.Reflection.FieldInfo fieldInfo = t.GetField(Name);
                return fieldInfo.GetValue(o).ToString();
            }
        }

        public bool IsKeyField
        {
            get { return false; }
        }

        /// <summary>
        /// Converts the text with DateTime.Parse under the current culture before storing it, so
        /// text that is not a date throws FormatException. The property is tried before the field,
        /// in the same order as GetValue.
        /// </summary>
        public void SetValue(object o, string txt)
        {
            Type t = o.GetType();
            System.Reflection.PropertyInfo propertyInfo = t.GetProperty(Name);
            if (propertyInfo != null)
            {
                propertyInfo.SetValue(o, DateTime.Parse(txt), null);
            }
            else
            {
                System.Reflection.FieldInfo fieldInfo = t.GetField(Name);
                fieldInfo.SetValue(o, DateTime.Parse(txt));
            }
        }

    }

    /// <summary>
    /// —пецификатор узла объекта регистрации документа
    /// </summary>
    public class TreeChild : ITreeChild
    {
		#region ITreeChild members
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string mName;
		/// <summary>
		/// »м€ узла
        /// </summary>
		public string Name { [DebuggerStepThrough] get { return mName; } [DebuggerStepThrough] private set { mName = value; } }
		/// <summary>
		/// When set, the property called Name must hold an IList and this node selects the element
		/// at Index. When null, the node selects the property value itself.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? mIndex;
		/// <summary>
		/// »ндекс узла
        /// </summary>
		public int? Index { [DebuggerStepThrough] get { return mIndex; } [DebuggerStepThrough] private set { mIndex = value; } }
		/// <summary>
		/// Placeholder copied into a null property or list slot by SubTypeFieldSpecifier.GetObject.
		/// SetValue also takes its runtime type as the conversion target when the current value is
		/// null.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Object mIsNull;
		/// <summary>
		/// “ип узла объекта регистрации документа
        /// </summary>
		public Object IsNull { [DebuggerStepThrough] get { return mIsNull; } [DebuggerStepThrough] private set { mIsNull = value; } }
		/// <summary>
		/// Decides whether SubTypeFieldSpecifier.SetValue converts the text to the target's type
		/// through ToObject (true) or stores the raw string (false) on the last node of a
		/// multi-node path.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool mNullable;
		/// <summary>
		/// «наковость объекта
        /// </summary>
		public bool Nullable { [DebuggerStepThrough] get { return mNullable; } [DebuggerStepThrough] private set { mNullable = value; } }
		#endregion

		/// <summary>
		/// ѕараметризованный конструктор узла объекта регистрации документа
		/// </summary>
		public TreeChild(string name,
		  int? index, Object isNull, bool nullable)
        {
            Name = name;
            Index = index;
            IsNull = isNull;
            Nullable = nullable;
        }
    }

    /// <summary>
    /// «начени€ формата текста
    /// </summary>
    public class FormatTextBox : IFormatTextBox
    {
        #region IFormatTextBox members

		/// <summary>
		/// When set, caps the editor's MaxLength, trims text already in the box when its handle is
		/// created, and cuts the string that GetValue returns.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int? mLength;
		/// <summary>
        /// ƒлина текста формата
        /// </summary>
		public int? Length { [DebuggerStepThrough] get { return mLength; } [DebuggerStepThrough] private set { mLength = value; } }
		/// <summary>
		/// Copied to TextBox.ReadOnly only when it has a value; null leaves the TextBox default.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool? mReadOnly;
		/// <summary>
        /// ¬озможность чтени€
        /// </summary>
		public bool? ReadOnly { [DebuggerStepThrough] get { return mReadOnly; } [DebuggerStepThrough] private set { mReadOnly = value; } }
		/// <summary>
		/// Called with the editor control on every text change, right after the shared context's
		/// StartValidation.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ValidateControl mValidateFunc;
		/// <summary>
        ///  онтроллер формата
        /// </summary>
		public ValidateControl ValidateFunc { [DebuggerStepThrough] get { return mValidateFunc; } [DebuggerStepThrough] private set { mValidateFunc = value; } }
		/// <summary>
		/// Created on first access and then reused, so every SubTypeFieldSpecifier works with this
		/// one context.
		/// </summary>
		private static ValidationContext mValidationContextInstance;
		public static ValidationContext ValidationContextInstance
        {
			[DebuggerStepThrough]
			get
            {
				if (mValidationContextInstance == null)
					mValidationContextInstance = new ValidationContext();
				return mValidationContextInstance;
            }
        }
        #endregion
        /// <summary>
        /// The parameters share names with the properties, so the assignments need this to reach
        /// the properties.
        /// </summary>
        public FormatTextBox(int? Length, bool? ReadOnly, ValidateControl validateFunc)
        {
            this.Length = Length;
            this.ReadOnly = ReadOnly;
            this.ValidateFunc = validateFunc;
        }
    }

    /// <summary>
    /// Supports custom ICustomFields 
    /// </summary>
    public class CustomFieldSpecifier : IFieldSpecifier
    {
        /// <summary>
        /// Group label used unless the two-argument constructor replaces it.
        /// </summary>
        private string _readableGroupName = "Пользовательское поле";
        private string _name = String.Empty;
        private string _readableName = String.Empty;
        /// <summary>
        /// Name and ReadableName stay empty until they are set through their properties.
        /// </summary>
        public CustomFieldSpecifier()
        {
        }

        /// <summary>
        /// The same name serves as the lookup key for custom fields and as the display label.
        /// </summary>
        public CustomFieldSpecifier(string name)
        {
            this.Name = name;
            this.ReadableName = name;

        }

        public CustomFieldSpecifier(string name, string group)
            : this(name)
        {
            this._readableGroupName = group;

        }

        #region IFieldSpecifier Members

        public bool CanBeEditedInPlace
        {
            get { return true; }
        }

        public Control CreateEditor()
        {
            return new TextBox();

        }

        /// <summary>
        /// Returns the value of the first non-null field whose Name equals this specifier's name
        /// and whose Value is not empty. A match with an empty value is skipped, so a later field
        /// with the same name can supply the value. Objects without ICustomFields, and searches
        /// with no match, give String.Empty.
        /// </summary>
        public string GetValue(object o)
        {
            ICustomFields subject = o as ICustomFields;
            if (subject != null)
            {

                foreach (ICustomField fld in subject.CustomFields)
                {
                    if (fld != null)
                        if (fld.Name == this._name)
                            if (!String.IsNullOrEmpty(fld.Value))
                                return fld.Value;

                }
            }
            return String.Empty;
        }

        public bool IsKeyField
        {
            get { return false;  }
        }

        /// <summary>
        /// Stores the trimmed text in the first field with a matching name, so "  abc " becomes
        /// "abc". Objects that do not implement ICustomFields are left untouched.
        /// </summary>
        public void SetValue(object o, string txt)
        {
            ICustomFields subject = o as ICustomFields;
            if (subject != null)
            {
                if (subject.CustomFields.Count > 0)
                {

                    foreach (ICustomField fld in subject.CustomFields)
                    {
                        if (fld != null)
                            if (fld.Name == this._name)
                            {
                                fld.Value = txt.Trim();
                                return;
                            }

                    }
                }
                // Reached when the list is empty or no field has this name, so a field is added
                // only once per name. The next call then finds and updates that field.
                subject.CustomFields.Add(new CustomField(this._name, txt.Trim()));
            }

        }

        /// <summary>
        /// Readable name of entry field
        /// </summary>
        public string ReadableName
        {
            [DebuggerStepThrough]
            get
            {
                return this._readableName;
            }
            set
            {
                this._readableName = value;
            }
        }

        /// <summary>
        /// Name (key) of entry field
        /// </summary>
        public string Name
        {
            [DebuggerStepThrough]
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }

        }




        public string ReadableGroupName
        {
            [DebuggerStepThrough]
            get
            {
                return this._readableGroupName;
            }
            set
            {
                this._readableGroupName = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// —пецификатор типа объектов регистрации
    /// </summary>
    public class SubTypeFieldSpecifier : IFieldSpecifier
    {
        /// <summary>
        /// Name (key) of entry field
        /// </summary>
        public string Name
        {
            // Always empty, because this specifier finds its value through the _tree path rather
            // than through a member name.
            get { return String.Empty; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string mReadableGroupName;
		/// <summary>
        /// Readable group name of entry field
        /// </summary>
		public string ReadableGroupName { [DebuggerStepThrough] get { return mReadableGroupName; } [DebuggerStepThrough] private set { mReadableGroupName = value; } }
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string mReadableName;
		/// <summary>
        /// Readable name of entry field
        /// </summary>
		public string ReadableName { [DebuggerStepThrough] get { return mReadableName; } [DebuggerStepThrough] private set { mReadableName = value; } }

        /// <summary>
        /// Path from the subject to the value. _tree[0] is applied to the subject, and each later
        /// node is applied to the result of the node before it. GetValue and SetValue read _tree[0]
        /// without checking, so the array needs at least one node.
        /// </summary>
        private ITreeChild[] _tree = null;
        private IFormatTextBox _format = null;
        private ValidationContext _context = null;
        /// <summary>
        /// ‘абрика параметризованного конструктора спецификатора типа объектов регистрации 
        /// </summary>
        public SubTypeFieldSpecifier(string rgn,
            string rn, ITreeChild[] tree, IFormatTextBox format)
        {

            ReadableGroupName = rgn;
            ReadableName = rn;
            _tree = tree;
            _format = format;
            // Every instance shares the static context, and Initialize runs on it again each time
            // a specifier is built.
            _context = FormatTextBox.ValidationContextInstance;
            _context.Initialize();
        }

        #region IFieldSpecifier Members

        /// <summary>
        /// Unlike the other specifiers in this file, this one reports false.
        /// </summary>
        public bool CanBeEditedInPlace
        {
            get { return false; }
        }

        /// <summary>
        /// ReadOnly and Length are applied only when the format has them. A null format gives a
        /// plain TextBox that still carries both handlers.
        /// </summary>
        public Control CreateEditor()
        {
            TextBox result = new TextBox();
            if (_format != null)
            {
                if (_format.ReadOnly != null)
                {
                    result.ReadOnly = _format.ReadOnly.Value;
                }
                if (_format.Length != null)
                {
                    result.MaxLength = _format.Length.Value;

                }
            }
            // MaxLength limits only typing, not text assigned in code, so tb_HandleCreated cuts
            // any longer text already set.
            result.HandleCreated += new EventHandler(tb_HandleCreated);
            result.TextChanged += new EventHandler(tb_TextChanged);
            return result;
        }

        /// <summary>
        /// StartValidation runs on the shared context on every change, even when there is no format
        /// or no ValidateFunc.
        /// </summary>
        private void tb_TextChanged(object sender, EventArgs e)
        {
            _context.StartValidation();
            if (_format != null)
            {
                if (_format.ValidateFunc != null)
                {
                    _format.ValidateFunc((Control)sender);
                }
            }
        }

        /// <summary>
        /// With Length 5, text "abcdefgh" that is already in the box becomes "abcde" once the
        /// handle exists.
        /// </summary>
        private void tb_HandleCreated(object sender, EventArgs e)
        {
            if (_format != null)
            {
                TextBox tb = (TextBox)sender;

                if (_format.Length != null)
                {
                    if (tb.Text.Length > _format.Length.Value)
                    {
                        tb.Text = tb.Text.Substring(0, _format.Length.Value);
                    }
                }
            }
        }

        /// <summary>
        /// A null parent yields null, so a broken chain stops here. The node's property is read by
        /// name through reflection, and a missing public property throws.
        /// </summary>
        public object GetObject(object o, ITreeChild tree)
        {
            if (o == null)
                return null;
            Type t = o.GetType();
            object ot = t.GetProperty(tree.Name).GetValue(o, null);
            object result;
            if (tree.Index != null)
            {
                // если полю присвоена пустота - пустота преобразуетс€ в обнуленный список
                if (((System.Collections.IList)ot).Count == 0)
                {
                    // Padding happens only when the list is empty. With Index 2, three copies of
                    // IsNull are added. A non-empty list shorter than Index+1 still throws.
                    for (int i = 0; i < tree.Index.Value + 1; i++)
                    {
                        ((System.Collections.IList)ot).Add(CopyPlaceholder(tree.IsNull));
                    }
                }
                result = ((System.Collections.IList)ot)[tree.Index.Value];
            }
            else
            {
                result = ot;
            }

            // A null value is replaced by writing a copy of IsNull into the property (or the list
            // element) and reading it back. Reading therefore mutates the object.
            if (result == null)
            {
                if (tree.Index != null)
                {
                    ((System.Collections.IList)ot)[tree.Index.Value] = CopyPlaceholder(tree.IsNull);
                    result = ((System.Collections.IList)ot)[tree.Index.Value];
                }
                else
                {
                    // After the write, the value is read back through the getter, so the result is
                    // whatever the property returns, not the copy that was passed in.
                    t.GetProperty(tree.Name).SetValue(o, CopyPlaceholder(tree.IsNull), null);
                    result = t.GetProperty(tree.Name).GetValue(o, null);
                }
            }
            return result;
        }

        /// <summary>
        /// Null, strings and value types are returned as they are. Other objects get a shallow
        /// MemberwiseClone through reflection, so each property or list slot gets its own instance
        /// instead of sharing the IsNull object, though objects nested inside it are still shared.
        /// </summary>
        private static object CopyPlaceholder(object value)
        {
            if (value == null || value is string || value.GetType().IsValueType)
                return value;
            return typeof(object).GetMethod("MemberwiseClone",
                System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(value, null);
        }


        /// <summary>
        /// Feeds each node's result into the next node, so a path such as [Owner, Name] reads
        /// subject.Owner and then Owner.Name. Reading can write placeholders into the object. With
        /// Length 3, the value "12345" comes back as "123", and a null value gives String.Empty.
        /// </summary>
        public string GetValue(object o)
        {
            object v = GetObject(o, _tree[0]);
            for (int i = 1; i < _tree.Length; i++)
            {
                v = GetObject(v, _tree[i]);
            }
            return (v != null) ? (_format == null || _format.Length == null || v.ToString().Length <= _format.Length.Value ? v.ToString() : (v.ToString().Substring(0, _format.Length.Value))) : String.Empty;

        }

        public bool IsKeyField => false;

        /// <summary>
        /// Only DateTime, int, float, double and string are handled, and numbers and dates are
        /// parsed under the current culture. Text that does not parse throws, and any other type
        /// gives null, which SetValue then stores.
        /// </summary>
        private object ToObject(Type t, string txt)
        {
            if (t == typeof(DateTime))
            {
                return DateTime.Parse(txt);
            }
            else if (t == typeof(int))
            {
                return int.Parse(txt);
            }
            else if (t == typeof(float))
            {
                return float.Parse(txt);
            }
            else if (t == typeof(double))
            {
                return double.Parse(txt);
            }
            else if (t == typeof(String))
            {
                return txt;
            }
            return null;

        }

        /// <summary>
        /// Resolves every node but the last with GetObject and then writes the last node on the
        /// object it reached. For three nodes, v becomes GetObject(GetObject(o, t0), t1) and the
        /// write goes to t2. For two nodes the loop does not run and mid stays 1.
        /// </summary>
        public void SetValue(object o, string txt)
        {
            object v = GetObject(o, _tree[0]);
            int mid = 0;
            if (_tree.Length > 1)
            {
                mid = 1;
                for (; mid < _tree.Length - 1; mid++)
                {
                    v = GetObject(v, _tree[mid]);
                }
                // If the object that holds the last node is null, nothing is written and no error
                // is raised.
                if (v != null)
                {
                    // A Nullable node is converted to the runtime type of its current value, or
                    // of IsNull when that value is null. Other nodes receive the raw string.
                    if (_tree[mid].Index != null)
                    {
                        // Fetching the item first pads an empty list and fills a null slot, so the
                        // index exists before the assignment. The item's type is then the
                        // conversion target.
                        object item = GetObject(v, _tree[mid]);
                        ((System.Collections.IList)v.GetType().GetProperty(_tree[mid].Name).GetValue(v, null))[_tree[mid].Index.Value] =
                            _tree[mid].Nullable ? ToObject(item.GetType(), txt) : txt;
                    }
                    else if (_tree[mid].Nullable)
                    {
                        v.GetType().GetProperty(_tree[mid].Name)
                            .SetValue(v,
                                ToObject((v.GetType().GetProperty(
                                    _tree[mid].Name).GetValue(v, null) ?? _tree[mid].IsNull).GetType(), txt), null);

                    }
                    else
                    {
                        v.GetType().GetProperty(_tree[mid].Name).SetValue(v, txt, null);
                    }
                }
            }
            else
            {
                // A single-node path always converts through ToObject and ignores Nullable. It
                // takes the type of the current value, or of IsNull when that value is null, so
                // text on an int property is parsed as an int.
                object o1 = o.GetType().GetProperty(_tree[mid].Name).GetValue(o, null);
                if (o1 == null)
                {
                    o1 = _tree[0].IsNull;

                }
                o.GetType().GetProperty(_tree[0].Name).SetValue(o, ToObject(o1.GetType(), txt), null);

            }
        }

        #endregion
    }
}
