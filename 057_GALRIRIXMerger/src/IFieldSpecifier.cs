namespace GALRIRIX.Merger
{
	/// <summary>
	/// Describes one field of a record: its names, how it is read and written as text, and how its
	/// editor is built.
	/// </summary>
	public interface IFieldSpecifier
	{
		/// <summary>
		/// Отображаемое имя группы
		/// </summary>
		string ReadableGroupName	{ get; }
		/// <summary>
		/// Отображаемое имя
		/// </summary>
		string ReadableName	    	{ get; }
        
		string Name					{ get; }
		bool   IsKeyField			{ get; }

		bool   CanBeEditedInPlace	{ get; }

		string GetValue(object o);
		void   SetValue(object o, string txt);

		/// <summary>
		/// The resolver dialog calls this three times per field, so each call must return a new
		/// control.
		/// </summary>
		System.Windows.Forms.Control CreateEditor();
	}
}
