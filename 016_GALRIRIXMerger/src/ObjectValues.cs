/*
 * ObjectValues holds an old, a new and a merged object with one FieldValues per field specifier.
 * Each FieldValues is bound back to this holder, so its values are read from these three objects,
 * and every merge call is passed on to each field. ProxyObjectValues forwards every IObjectValues
 * member to another instance given to its constructor or to SetOriginal.
 * ObjectValuesWithFilteredFields replaces Fields with a fresh list chosen by four display flags.
 * AreEqual compares two objects through the string values the field specifiers read.
 */
using System.Collections;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Proxy for values of old, new, merged objects. 
	/// </summary>
	public class ProxyObjectValues : IObjectValues
	{
		/// <summary>
		/// Null until set, and every member dereferences it, so a proxy used before SetOriginal
		/// throws NullReferenceException.
		/// </summary>
		protected IObjectValues		m_OriginalObjectValues;

		public ProxyObjectValues()
		{
			this.m_OriginalObjectValues			= null;
		}

		public void	SetOriginal(IObjectValues o)
		{
			this.m_OriginalObjectValues			= o;
		}

		public ProxyObjectValues(IObjectValues o)
		{
			this.SetOriginal(o);
		}
		#region IObjectValues members

		/// <summary>
		/// Fields and the two DefaultMergeWith methods are virtual; Old, New, Merged, DefaultMerge
		/// and NameForList always forward.
		/// </summary>
		public virtual IList Fields{get{return this.m_OriginalObjectValues.Fields;}}

		public object	Old{get{return this.m_OriginalObjectValues.Old;}}

		public object	New{get{return this.m_OriginalObjectValues.New;}}

		public object Merged{get{return this.m_OriginalObjectValues.Merged;}}

		public bool DefaultMerge()
		{
			return m_OriginalObjectValues.DefaultMerge();
		}

		public virtual void DefaultMergeWithOldObj()
		{
			this.m_OriginalObjectValues.DefaultMergeWithOldObj();
		}

		public virtual void DefaultMergeWithNewObj()
		{
			this.m_OriginalObjectValues.DefaultMergeWithNewObj();
		}

		public string NameForList(object o)
		{
			return m_OriginalObjectValues.NameForList(o);
		}
		#endregion
	}

	public class ObjectValuesWithFilteredFields : ProxyObjectValues
	{
		public bool				m_ShowOldEmpty = true;
		public bool				m_ShowNewEmpty = true;
		public bool 			m_ShowBothEmpty = true;
		public bool 			m_ShowBothEqual = true;

		public ObjectValuesWithFilteredFields()
		{
		}

		public ObjectValuesWithFilteredFields(IObjectValues o)
				: base(o)
		{
		}

		private bool IsEmpty(string s)
		{
			return s == null || s.Length == 0;
		}

		public override IList Fields
		{
			get
			{
				// A new list is built on each read, so changing it leaves the original fields
				// alone, though its items are the same FieldValues instances.
				ArrayList list = new ArrayList();
				
				foreach(FieldValues fv in this.m_OriginalObjectValues.Fields)
				{
					// Example: Old null and New "" count as both empty and are shown only when
					// m_ShowBothEmpty is set. Non-empty values that differ fail the flag clauses
					// but pass the last one, so they are always shown.
					if(	m_ShowOldEmpty && IsEmpty(fv.Old) && !IsEmpty(fv.New) ||
						m_ShowNewEmpty && IsEmpty(fv.New) && !IsEmpty(fv.Old) ||
						m_ShowBothEmpty && IsEmpty(fv.Old) && IsEmpty(fv.New) ||
						m_ShowBothEqual && fv.Old == fv.New && !IsEmpty(fv.Old) ||
						fv.Old != fv.New && !IsEmpty(fv.Old) && !IsEmpty(fv.New)
						)
					{
						list.Add(fv);
					}
				}
				return list;
			}
			
		}
	}
	/// <summary>
	/// Объект, определяющий наборы значений полей объектов
	/// </summary>
	public	class ObjectValues : IObjectValues
	{
        protected object m_Old;

        protected object m_New;

        protected object m_Merged;

        protected ArrayList m_Fields = new ArrayList();

		public static bool AreEqual(object o1, object o2, IEnumerable fields)
		{
			// Values are compared with string equality, so null matches only null; an empty field
			// list returns true.
			foreach(FieldValues fv in fields)
			{
				string v1	= fv.FieldSpecificator.GetValue(o1);
				string v2	= fv.FieldSpecificator.GetValue(o2);
				
				if(v1 != v2)
					return false;
			}
			return true;
		}

        /// <summary>
        /// Leaves m_Fields empty; ConflictBuffer fills it after calling this.
        /// </summary>
        public ObjectValues(object Old, object New, object Merged)
        {
            this.m_Old = Old;
            this.m_New = New;
            this.m_Merged = Merged;
        }
        /// <summary>
        /// создание структуры с заполнением полей
        /// </summary>
        /// <param name="FieldSpecifiers">спецификаторы полей, по одному для каждого поля объекта</param>
        public ObjectValues(object Old, object New, object Merged, IFieldSpecifier[] FieldSpecifiers)
        {
            this.m_Old = Old;
            this.m_New = New;
            this.m_Merged = Merged;
            foreach (IFieldSpecifier fs in FieldSpecifiers)
            {
                this.m_Fields.Add(new FieldValues(this, fs));
            }
        }

        public ObjectValues(ObjectValues o)
        {
            this.m_Old = o.m_Old;
            this.m_New = o.m_New;
            this.m_Merged = o.m_Merged;
            // The copy gets new FieldValues bound to itself but shares the specifiers and the same
            // Old, New and Merged references.
            foreach (FieldValues fs in o.m_Fields)
            {
                this.m_Fields.Add(new FieldValues(this, fs.FieldSpecificator));
            }
        }
		/// <summary>
		/// свойство-массив, связанное с основным
		/// на настоящий момент - только набор спецификаторов полей.
		/// Так как наше дело простое:
		/// чтение и запись в базовое свойство
		/// доступ к имени поля и имени группы
		/// </summary>
        public IList Fields
        {
            get
            {
                // The internal list itself is returned, so callers that change it change this
                // object.
                return this.m_Fields;
            }
        }

        public object Old
        {
            get
            {
                return m_Old;
            }
        }

        public object New
        {
            get
            {
                return m_New;
            }
        }

        public object Merged
        {
            get
            {
                return m_Merged;
            }
        }

        public bool DefaultMerge()
        {
            bool b = true;
            // Every field is merged even after one fails. False means at least one field had
            // differing values of equal length, which FieldValues.DefaultMerge leaves unset.
            foreach (FieldValues fv in m_Fields)
            {
                if (!fv.DefaultMerge())
                {
                    b = false;
                }
            }
            return b;
        }

        public virtual void DefaultMergeWithOldObj()
        {
            foreach (FieldValues fv in m_Fields)
            {
                fv.DefaultMergeWithOldObj();
            }
        }

        public virtual void DefaultMergeWithNewObj()
        {
            foreach (FieldValues fv in m_Fields)
            {
                fv.DefaultMergeWithNewObj();
            }
        }

        public virtual string NameForList(object o)
        {
            // A null o throws NullReferenceException.
            return o.ToString();
        }
    }
}
