using System.Windows.Forms;


namespace GALRIRIX.Merger
{
	/// <summary>
	/// Значения одного поля для старого, нового и объединённого объектов
	/// </summary>
	public class FieldValues
	{
        private IFieldSpecifier fieldSpecificator; // Доступ к свойству
		private IObjectValues _ovalues;

		public IFieldSpecifier	FieldSpecificator{get{return this.fieldSpecificator;}}
		public string	Name{get{return this.fieldSpecificator.ReadableName;}}
		public string	GroupName{get{return this.fieldSpecificator.ReadableGroupName;}}
		/// <summary>
		/// Values are read through the specifier on every access, never cached, so they follow
		/// edits to the objects.
		/// </summary>
		public string	Old{get{return this.fieldSpecificator.GetValue(this._ovalues.Old);}}
		public string	New{get{return this.fieldSpecificator.GetValue(this._ovalues.New);}}
		public string	Merged
						{
							get{return this.fieldSpecificator.GetValue(this._ovalues.Merged);}
							// Writes into the merged object through the specifier.
							set{this.fieldSpecificator.SetValue(this._ovalues.Merged, value);}
						}

		public FieldValues(IObjectValues ovalues, IFieldSpecifier FieldSpec)
		{
			this._ovalues				= ovalues;
			this.fieldSpecificator		= FieldSpec;
		}

		public bool DefaultMerge()
		{
			// The longer value wins, and New wins cases where Old is null or empty; different values
			// of equal length are not chosen here and false is returned.
			// Example: Old "Ivanov", New "Ivanov I." gives New; Old "Ivanov I.", New "Ivanov"
			// gives Old.
			if(Old == null || New != null && New.Length > Old.Length || New == Old || Old == "")
			{
				Merged = New;
				return true;
			}
			else if(New == null || Old.Length > New.Length || New == "")
			{
				Merged = Old;
				return true;
			}
			else
			{
				return false;
			}
		}

		public virtual void DefaultMergeWithOldObj()
		{
			// Old is used only when DefaultMerge reports no choice.
			if(!this.DefaultMerge())
			{
				Merged = Old;
			}
		}

		public virtual void DefaultMergeWithNewObj()
		{
			if(!this.DefaultMerge())
			{
				Merged = New;
			}
		}

		#region Создание Контрола

		public Control CreateEditor()
		{
			return this.fieldSpecificator.CreateEditor();
		}

		public bool IsKeyField()
		{
			return this.fieldSpecificator.IsKeyField;
		}

		#endregion

	} // FieldValues
}
