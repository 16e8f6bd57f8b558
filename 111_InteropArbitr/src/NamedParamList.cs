using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Arbitr
{
	/// <summary>
	/// Class for named parameters list
	/// </summary>
	public class NamedParamList : List<NamedParam>
	{
		/// <summary>
		/// Return parameters by name
		/// </summary>
		/// <param name="name">Parameter name</param>
		/// <returns>NamedParam</returns>
		public NamedParam GetParamByName(string name)
		{
			// Throws InvalidOperationException when no entry has this key; with duplicate keys the
			// first added one wins.
			return this.First(e => e.Key == name);
		}
		
		/// <summary>
		/// Return parameters by name
		/// </summary>
		/// <param name="names">Names list</param>
		/// <returns>NamedParam list</returns>
		public NamedParamList GetParamsByNames(string[] names)
		{
			var tempList = new NamedParamList();
			foreach(var name in names)
			{
				// Result keeps the order of names; a name not found throws, so the partial list is
				// never returned.
				tempList.Add(this.First(e => e.Key == name));
			}
			return tempList;
		}
		
		/// <summary>
		/// Return parameter values by names
		/// </summary>
		/// <param name="names">Names list</param>
		/// <returns>Object array</returns>
		public object[] GetParamsValuesByNames(string[] names)
		{
			// A missing name stops the loop; values collected so far are kept and one empty-string
			// value is appended for the failure.
			var tempList = new NamedParamList();
			try
			{
				foreach(var name in names)
				{
					tempList.Add(this.First(e => e.Key == name));
				}	
			}
			catch(Exception)
			{
				tempList.Add( new NamedParam() {Key = string.Empty, value = string.Empty} );
			}
			
			// Example: names {"a","x","b"} with "x" absent gives {value of a, ""}, so positions no
			// longer match names.
			return tempList.Select(e => e.value).ToArray();
		}
		
		
		/// <summary>
		/// Return parameter value by name
		/// </summary>
		/// <param name="name">Name</param>
		/// <returns>object</returns>
		public object GetParamValueByName(string name)
		{
			return this.First(e => e.Key == name).value;
		}
		
		/// <summary>
		/// Function check exist parameters in list
		/// </summary>
		/// <param name="name">Key value</param>
		/// <returns>Bool</returns>
		public bool CheckExistParam(string name)
		{
			// Use this before the getters above, since they throw on a missing key.
			return this.Any(e=>e.Key == name);
		}
	}
}
