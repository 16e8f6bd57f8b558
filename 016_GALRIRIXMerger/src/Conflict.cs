/*
 * Conflict pairs an old, a new and a merged object with per-field values and records in Decision
 * how the pair is to be imported. The resolver methods set Decision, and the two merge resolvers
 * also fill the merged object field by field through the inherited default merge. ConflictBuffer
 * copies a conflict's decision and routes every field through a BufferedFieldSpecifier built on
 * the shared merged object. Its SaveData later writes the decision back and calls SaveData on each
 * of those specifiers.
 */
#region Using directives


#endregion

namespace GALRIRIX.Merger
{
	public class Conflict : ObjectValues
	{
		public ConflictDecision Decision = ConflictDecision.Conflicted;
		#region Конструкторы

		// Сигнатура с сильной типизацией
		public Conflict(object aOld, object aNew, object aMerged, IFieldSpecifier[] aFieldSpecifiers) :
            base (aOld, aNew, aMerged, aFieldSpecifiers)
		{
		}
		// Копирование конфликта
		public Conflict(Conflict c) :
            base(c)
		{
			// The base copy constructor rebuilds the fields bound to this copy but knows nothing
			// of Decision, so it is copied here.
			this.Decision	= c.Decision;
		}
		// Универсальная сигнатура
        public Conflict(object Old, object New, object Merged) : 
            base (Old, New, Merged)
        {
        }

		#endregion

		#region Делегаты

		/// <summary>
		/// The static wrappers below match this signature, so a resolution can be chosen and passed
		/// around as a delegate value.
		/// </summary>
		public delegate void Resolve(Conflict c);
		
		#endregion

		#region Статические поводыри

		// Для методов объекта конфликта статика с тем же именем
		public static void sIgnore(Conflict c)
		{
			c.Ignore();
		}
		public static void sAddNew(Conflict c)
		{
			c.AddNew();
		}
		public static void sMergeBasedOnNew(Conflict c)
		{
			c.MergeBasedOnNew();
		}
		public static void sMergeBasedOnOld(Conflict c)
		{
			c.MergeBasedOnOld();
		}

		#endregion

        #region Разрешители

		public virtual void Ignore()
		{
			this.Decision = ConflictDecision.Ignore;
		}
		public virtual void AddNew()
		{
			this.Decision = ConflictDecision.Add;
		}
		public virtual void MergeBasedOnNew()
		{
			this.Decision = ConflictDecision.Merge;
			// Differing values of equal length take New here: Old "ab" and New "cd" leave
			// FieldValues.DefaultMerge returning false, so the merged field becomes "cd".
			this.DefaultMergeWithNewObj();
		}
		public virtual void MergeBasedOnOld()
		{
			this.Decision = ConflictDecision.Merge;
			// Differing values of equal length take Old here, so Old "ab" and New "cd" give "ab".
			this.DefaultMergeWithOldObj();
		}

        #endregion

        #region Вспомогательные названия

        public virtual string		OldObjectName
		{
			get { return this.NameForList(this.m_Old); }
		}

		public virtual string		MergedObjectName
		{
			get
			{
				if(this.Decision == ConflictDecision.Equal ||Decision == ConflictDecision.Conflicted ||this.Decision == ConflictDecision.Ignore)
				{
					return "Не импортируется";
				}
				else
				{
					return this.NameForList(this.m_Merged);
				}
			}
		}

		public string DecisionText
		{
			get
			{
				switch(this.Decision)
				{
					case ConflictDecision.Add:
					{
						return "Добавить";
					}
					case ConflictDecision.Ignore:
					{
						return "Игнорировать";
					}
					case ConflictDecision.Merge:
					{
						return "Объединить";
					}
					case ConflictDecision.Conflicted:
					{
						return "Конфликт";
					}
					default:
					{
						return "Идентичны";
					}
				}
			}
		}
		#endregion
        
	} // Conflict

	public class ConflictBuffer : Conflict
	{
		private Conflict c;

		/// <summary>
		/// The three-argument base constructor adds no fields, so m_Fields starts empty and the
		/// loop below fills it with buffered entries.
		/// </summary>
		public ConflictBuffer(Conflict c) : 
			base(c.Old, c.New, c.Merged)
		{
			this.c			= c;			// Сюда сохраняем искомый элемент
			this.Decision	= this.c.Decision;
			foreach(FieldValues fsc in this.c.Fields)
			{
				BufferedFieldSpecifier fs = new BufferedFieldSpecifier(fsc.FieldSpecificator, this.Merged);
				this.m_Fields.Add(new FieldValues(this, fs));
			}
		}

		public void SaveData()
		{
			this.c.Decision		= this.Decision;
			foreach(FieldValues fv in this.Fields)
			{
				((BufferedFieldSpecifier)fv.FieldSpecificator).SaveData();
			}
		}
	}
}
