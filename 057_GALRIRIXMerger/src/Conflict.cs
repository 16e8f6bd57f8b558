/*
 * Holds one import conflict between an old, a new and a merged object, together with the decision
 * taken for it. Each resolution method sets Decision, and the merge methods also fill the merged
 * object field by field. MergedObjectName and DecisionText turn that state into text for lists.
 * ConflictBuffer copies a conflict into an editable copy over the same objects. Its SaveData
 * writes the decision and the field edits back to the original conflict.
 */
namespace GALRIRIX.Merger{
public class Conflict : ObjectValues
	{
		/// <summary>
		/// Every conflict starts unresolved. MergedObjectName reports it as not imported until a
		/// resolution method changes the decision.
		/// </summary>
		public ConflictDecision Decision = ConflictDecision.Conflicted;

		public Conflict( object aOld, object aNew, object aMerged, IFieldSpecifier[] aFieldSpecifiers ) : base( aOld, aNew, aMerged, aFieldSpecifiers ) { }
        /// <summary>
        /// The base copy shares the Old, New and Merged references and rebuilds the FieldValues so
        /// they are bound to this copy. The decision is carried over as well.
        /// </summary>
        public Conflict( Conflict c ) : base( c ) { Decision = c.Decision; }
		/// <summary>
		/// This constructor leaves Fields empty. ConflictBuffer uses it and adds its own fields.
		/// </summary>
		public Conflict( object Old, object New, object Merged ) : base( Old, New, Merged ) { }

		/// <summary>
		/// These wrappers match the Resolve delegate signature, so a resolution can be passed
		/// around as a callback.
		/// </summary>
		public static void sIgnore( Conflict c )				{ c.Ignore(); }
		public static void sAddNew( Conflict c )				{ c.AddNew(); }
		public static void sMergeBasedOnNew( Conflict c )		{ c.MergeBasedOnNew(); }
		public static void sMergeBasedOnOld( Conflict c )		{ c.MergeBasedOnOld(); }

		public virtual void Ignore()
		{
			Decision = ConflictDecision.Ignore;
		}
		public virtual void AddNew()
		{
			Decision = ConflictDecision.Add;
		}
		public virtual void MergeBasedOnNew()
		{
			Decision = ConflictDecision.Merge;
			// Each field is merged by length first; only where that leaves the field undecided
			// (different values of equal length) does New win.
			DefaultMergeWithNewObj();
		}
		public virtual void MergeBasedOnOld()
		{
			Decision = ConflictDecision.Merge;
			DefaultMergeWithOldObj();
		}

		public virtual string OldObjectName { get { return NameForList( m_Old ); } }

		public virtual string MergedObjectName { 
			get {
				// Equal, Conflicted and Ignore all mean nothing is imported, so fixed text is
				// shown; only Add and Merge show the merged object's name.
				if( Decision == ConflictDecision.Equal
					|| Decision == ConflictDecision.Conflicted
					|| Decision == ConflictDecision.Ignore )
					return "Не импортируется";
				return NameForList( m_Merged );
			}
		}

        public string DecisionText {
            get {switch( Decision ) {
                    case ConflictDecision.Add:
                        return "Добавить";
                    case ConflictDecision.Ignore:
                        return "Игнорировать";
                    case ConflictDecision.Merge:
                        return "Объединить";
                    case ConflictDecision.Conflicted:
                        return "Конфликт";
                    // Equal, and any value not listed above, falls through to this text.
                    default:
                        return "Идентичны";
            }}
        }
		public delegate void Resolve( Conflict c );
	}

public class ConflictBuffer : Conflict
	{
		private Conflict m_OriginalConflict;

		/// <summary>
		/// The buffer shares the original's objects and starts with its decision. It gets no fields
		/// from the base constructor.
		/// </summary>
		public ConflictBuffer( Conflict c ) : base( c.Old, c.New, c.Merged )
		{
			m_OriginalConflict = c;

			Decision = m_OriginalConflict.Decision;

			// Each original field gets a matching field here whose specifier is wrapped in a
			// BufferedFieldSpecifier over Merged. This binds the fields to the buffer rather than
			// to the original.
			foreach( FieldValues fv in m_OriginalConflict.Fields ){
				BufferedFieldSpecifier fs = new BufferedFieldSpecifier( fv.FieldSpecificator, Merged );
				m_Fields.Add( new FieldValues( this, fs ) );
			}
		}

		/// <summary>
		/// The cast relies on every field holding a BufferedFieldSpecifier, which the constructor
		/// sets up.
		/// </summary>
		public void SaveData()
		{
			m_OriginalConflict.Decision = Decision;

			foreach( FieldValues fv in Fields ){
				BufferedFieldSpecifier fs = (BufferedFieldSpecifier)fv.FieldSpecificator;
				fs.SaveData();
			}
		}
	}
}
