/*
 * Holds an old, a new and a merged object and lists their fields as FieldValues; merges run field
 * by field into the merged object. ProxyObjectValues forwards every member to a wrapped
 * IObjectValues that is set in its constructor or through SetOriginal.
 * ObjectValuesWithFilteredFields overrides only Fields, returning the wrapped fields filtered by
 * four flags. AreEqual compares two objects through the field specifiers.
 */
using System.Collections;

namespace GALRIRIX.Merger{
public class ProxyObjectValues : IObjectValues
	{
		/// <summary>
		/// Null until SetOriginal or the one-argument constructor runs; any forwarded call made
		/// before that throws.
		/// </summary>
		protected IObjectValues m_OriginalObjectValues;

		public ProxyObjectValues() { m_OriginalObjectValues = null; }
		public void SetOriginal( IObjectValues o ) { m_OriginalObjectValues = o; }
		public ProxyObjectValues( IObjectValues o ) { SetOriginal( o ); }
		public virtual IList Fields { get { return m_OriginalObjectValues.Fields; } }
		public object Old { get { return m_OriginalObjectValues.Old; } }
		public object New { get { return m_OriginalObjectValues.New; } }
		public object Merged { get { return m_OriginalObjectValues.Merged; } }
		public bool DefaultMerge() { return m_OriginalObjectValues.DefaultMerge(); }
		public virtual void DefaultMergeWithOldObj() { m_OriginalObjectValues.DefaultMergeWithOldObj(); }
		public virtual void DefaultMergeWithNewObj() { m_OriginalObjectValues.DefaultMergeWithNewObj(); }
		public string NameForList( object o ) { return m_OriginalObjectValues.NameForList( o ); }
	}

public class ObjectValuesWithFilteredFields : ProxyObjectValues
	{
        /// <summary>
        /// All four categories are shown by default. The flags are public fields and can be changed
        /// between reads of Fields.
        /// </summary>
        public bool m_ShowOldEmpty = true;
		public bool m_ShowNewEmpty = true;
		public bool m_ShowBothEmpty = true;
		public bool m_ShowBothEqual = true;

		public ObjectValuesWithFilteredFields() : base() { }
		public ObjectValuesWithFilteredFields( IObjectValues o ) : base(o) { }

		private bool IsEmpty( string a ) { return ( a == null || a.Length == 0 ); }

		public override IList Fields{
			get{
				// A new list is built on every read, so the result is a snapshot. Both values are
				// read through the specifiers for each field.
				ArrayList res = new ArrayList();
				IList original = m_OriginalObjectValues.Fields;

				foreach( FieldValues fv in original )
					if( ( m_ShowOldEmpty && IsEmpty(fv.Old) && !IsEmpty(fv.New) )
						|| ( m_ShowNewEmpty && IsEmpty(fv.New) && !IsEmpty(fv.Old) )
						|| ( m_ShowBothEmpty && IsEmpty(fv.Old) && IsEmpty(fv.New) )
						|| ( m_ShowBothEqual && fv.Old == fv.New && !IsEmpty(fv.Old) )
						|| ( fv.Old != fv.New && !IsEmpty(fv.Old) && !IsEmpty(fv.New) ) )
						res.Add( fv );

				return res;
			}
		}
	}

public class ObjectValues : IObjectValues
	{
        public static bool AreEqual( object o1, object o2, IEnumerable fields )
        {
            // Values are read through each field's specifier and compared as strings; the first
            // difference returns false. An empty field list counts as equal.
            foreach( FieldValues fv in fields ) {
                string s1 = fv.FieldSpecificator.GetValue(o1);
                string s2 = fv.FieldSpecificator.GetValue(o2);
                if( s1 != s2 ) return false;
            }
            return true;
        }
		/// <summary>
		/// m_Merged is the target of every field write made through FieldValues.Merged.
		/// </summary>
		protected object m_Old, m_New, m_Merged;

		protected ArrayList m_Fields = new ArrayList();

		public ObjectValues( object Old, object New, object Merged )
		{
			m_Old = Old;
			m_New = New;
			m_Merged = Merged;
		}
		
		public ObjectValues( object Old, object New, object Merged, IFieldSpecifier[] FieldSpecifiers )
		{
			m_Old = Old;
			m_New = New;
			m_Merged = Merged;

			// One FieldValues per specifier, kept in the order given.
			foreach( IFieldSpecifier fs in FieldSpecifiers ) {
				m_Fields.Add( new FieldValues( this, fs ) );
			}
		}

		/// <summary>
		/// The copy shares the three object references, while its fields are rebuilt so they belong
		/// to the copy.
		/// </summary>
		public ObjectValues( ObjectValues o )
		{
			m_Old = o.m_Old;
			m_New = o.m_New;
			m_Merged = o.m_Merged;

			foreach( FieldValues fv in o.m_Fields )
				m_Fields.Add( new FieldValues( this, fv.FieldSpecificator ) );
		}

		public IList Fields { get { return m_Fields; } }
		public object Old { get { return m_Old; } }
		public object New { get { return m_New; } }
		public object Merged { get { return m_Merged; } }
		public bool DefaultMerge() {
			bool noConflicts = true;
			// There is no early exit, so every field that can be resolved is merged even after an
			// undecided one. The result is false if any field stayed undecided.
			foreach( FieldValues fv in m_Fields )
				if( ! fv.DefaultMerge() ) noConflicts = false;
			return noConflicts;
		}

		public virtual void DefaultMergeWithOldObj()
		{
			foreach( FieldValues fv in m_Fields )
				fv.DefaultMergeWithOldObj();
		}
		public virtual void DefaultMergeWithNewObj()
		{
			foreach( FieldValues fv in m_Fields )
				fv.DefaultMergeWithNewObj();
		}
		public virtual string NameForList( object o ) { return o.ToString(); }
	}
}
