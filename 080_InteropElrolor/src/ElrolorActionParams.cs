/*
 * A string key/value store for script parameters. Lookups return an empty string for a missing
 * key. AddData never stores an empty value, so an empty result always means the key is absent;
 * ElrolorAction.CheckParams relies on this.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Elrolor
{
	public class ElrolorActionParams
	{
		public string GetDataByParamName(string name)
		{
			bool flag = this.fields != null && this.fields.Any((KeyValuePair<string, string> d) => d.Key == name);
			if (flag)
			{
				return this.fields.First((KeyValuePair<string, string> d) => d.Key == name).Value;
			}
			return string.Empty;
		}

		public string[] GetParamsDataByNames(string[] names)
		{
			// The result has one slot per requested name, in the same order, with "" where a key
			// is missing.
			string[] array = new string[names.Count<string>()];
			for (int i = 0; i < names.Count<string>(); i++)
			{
				bool flag = this.fields.Any((KeyValuePair<string, string> d) => d.Key == names[i]);
				if (flag)
				{
					array[i] = this.fields.First((KeyValuePair<string, string> d) => d.Key == names[i]).Value;
				}
				else
				{
					array[i] = "";
				}
			}
			return array;
		}

		public Dictionary<string, string> GetAllParams()
		{
			// Returns the store's own dictionary, so changes made through it affect the store.
			return this.fields;
		}

		public void AddData(string key, string value)
		{
			// A null or empty key or value is ignored, and an existing key is overwritten.
			bool flag = !string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(value);
			if (flag)
			{
				this.fields[key] = value;
			}
		}

		public void ClearVault()
		{
			this.fields.Clear();
		}

		private readonly Dictionary<string, string> fields = new Dictionary<string, string>();
	}
}
