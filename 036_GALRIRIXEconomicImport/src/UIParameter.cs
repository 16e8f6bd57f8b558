/*
 * Named parameter backed by a Hashtable. Id, Name and Obj read and write fixed keys, and any other
 * key can be added through AddValue and read back through GetValue.
 */
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	public class UIParameter
	{
		public const string PARAM_ID = "id";
		public const string PARAM_NAME = "name";
		public const string PARAM_OBJECT = "object";

		/// <summary>
		/// Id, Name and Obj write through the indexer, which overwrites, while AddValue never
		/// overwrites.
		/// </summary>
		protected Hashtable values;

		public UIParameter(string name)
		{
			this.values = new Hashtable();
			Name = name;
		}

		public object Id
		{
			set { this.values[PARAM_ID] = value; }
			get { return GetValue(PARAM_ID); }
		}
		public string Name
		{
			set { this.values[PARAM_NAME] = value; }
			get { return GetValue(PARAM_NAME) as string; }
		}
		public object Obj
		{
			set { this.values[PARAM_OBJECT] = value; }
			get { return GetValue(PARAM_OBJECT); }
		}

		//METHODS
		public void AddValue(string key, object value)
		{
			// A key that is already present keeps its first value, and the new value is silently
			// dropped.
			if (!values.ContainsKey(key))
				values.Add(key, value);
		}
		public object GetValue(string key)
		{
			// A missing key gives null instead of throwing; Name also gives null when the stored
			// value is not a string.
			if (values.ContainsKey(key))
				return this.values[key];
			return null;
		}
		public override string ToString()
		{
			// Name is used as the display text wherever the object is turned into a string.
			return Name;
		}

	}

}
