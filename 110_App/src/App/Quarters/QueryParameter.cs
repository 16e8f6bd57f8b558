/*
 * Holds one name/value pair that ApiRequest puts into a URL or form data and can update by name.
 */
namespace App.Quarters
{
	public class QueryParameter
	{
		private string _name;
		private string _value;

		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		public string Value
		{
			get { return _value; }
			set { _value = value; }
		}

		public QueryParameter(string name, string value)
		{
			Name = name;
			Value = value;
		}
	}
}
