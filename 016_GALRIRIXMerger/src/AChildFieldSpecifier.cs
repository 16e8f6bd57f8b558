/*
 * Adapts an existing field specifier to a field that sits on an object reached from the edited
 * one. GetValue and SetValue first map the object through the subclass's GetChild, then delegate
 * to the wrapped specifier. Names, key status and the editor come straight from the wrapped
 * specifier; only the group name is this class's own.
 */
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public abstract class AChildFieldSpecifier : IFieldSpecifier
	{
		// »нфомраци€ о поле поделЄнного объекта
		private string readableGroupName;
		private IFieldSpecifier parentSpecifier;
		public static IFieldSpecifier PrepareFields;

		public AChildFieldSpecifier( string rgn, IFieldSpecifier spec )
		{
			readableGroupName = rgn;
			parentSpecifier = spec;
		}

		public Control CreateEditor()
		{
			return parentSpecifier.CreateEditor();
		}

		public string GetValue( object o )
		{
			return parentSpecifier.GetValue( GetChild( o ) );			
		}

		public void SetValue( object o,string txt )
		{
			parentSpecifier.SetValue( GetChild( o ), txt );
		}

		/// <summary>
		/// Must return the object that the wrapped specifier reads and writes for o; the result is
		/// passed on unchecked.
		/// </summary>
		public abstract object GetChild( object o );

		#region ¬ысокоуровневый интерфейс
		public string ReadableGroupName
		{
			get{	return readableGroupName;}
		}

		public string ReadableName
		{
			get{ return parentSpecifier.ReadableName;	}
		}

		public string Name
		{
			get{	return parentSpecifier.Name;}
		}

		public bool CanBeEditedInPlace
		{
			get{	return parentSpecifier.CanBeEditedInPlace; }
		}

		public bool IsKeyField
		{
			get{	return parentSpecifier.IsKeyField; }
		}
		#endregion

	}
}
