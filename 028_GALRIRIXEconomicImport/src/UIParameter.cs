using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Named bag of values for a UI list entry; ToString returns the name so list controls show it.
	/// </summary>
	public class UIParameter
	{
		public const string PARAM_ID = "id"; // id объекта
		public const string PARAM_NAME = "name"; // отображаемое имя
		public const string PARAM_OBJECT = "object"; // ссылка на объект
		
		protected Hashtable values;
		
		public object Id
		{
			get{ return GetValue( PARAM_ID ); }
			set{ values[PARAM_ID] = value; }
		}

		public string Name
		{
			get{ return GetValue( PARAM_NAME ) as string;}
			set{ values[PARAM_NAME] = value; }
		}

		public object Obj
		{
			get{ return GetValue( PARAM_OBJECT ); }
			set{ values[PARAM_OBJECT] = value; }
		}

		public UIParameter(string name)
		{
			values = new Hashtable();

			Name = name;
		}

		/// <summary>
		/// The first value for a key wins; later calls with the same key are ignored.
		/// </summary>
		public void AddValue( string key, object value )
		{
			if( !values.ContainsKey( key ) )
				values.Add( key, value );
		}
		/// <summary>
		/// A missing key gives null, so a stored null and an absent key look the same.
		/// </summary>
		public object GetValue( string key )
		{
			if( values.ContainsKey( key ) )
				return values[key];
			else return null;
		}
		public override string ToString()
		{
			return Name;
		}
	}
}
