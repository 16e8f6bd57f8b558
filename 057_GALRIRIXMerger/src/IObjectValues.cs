using System.Collections;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// The old, new and merged versions of one object, together with its field list.
	/// </summary>
	public interface IObjectValues
	{
		IList Fields { get; }
		object Old  { get; }
		object New  { get; }
		object Merged {get; }

		/// Для отображения object в списке, должен возвращать обязательно стринг!!!
		// только для отображения
		string NameForList( object o );
		/// <summary>
		/// The returned flag tells whether an automatic merge took place.
		/// </summary>
		bool DefaultMerge();

		void DefaultMergeWithOldObj();
		void DefaultMergeWithNewObj();
	}
}
