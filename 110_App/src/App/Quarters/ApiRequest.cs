/*
 * Builds the URL or the form data for a call to a remote API from a base URL, two section names
 * and the parameter list given to the constructor. ToString builds the URL with the default
 * section. When IsSecure is set, the parameters are left out of that URL and ToNameValueCollection
 * supplies them, together with the name of the first entry in Files. SetParameter changes the
 * QueryParameter objects in that list, so later builds use the new values.
 */
using System.Collections;
using System.Collections.Specialized;
using System.Text;
using App.Resources;

namespace App.Quarters
{
	public class ApiRequest
	{
		private readonly string _baseUrl;
		private readonly string _defaultSection;
		private readonly string _alternateSection;
		/// <summary>
		/// Every loop reads the items as QueryParameter, so an element of any other type throws
		/// InvalidCastException.
		/// </summary>
		private readonly IList _parameters;
		private bool _secure;
		private string[] _files;

		public ApiRequest(string baseUrl, string defaultSection, string alternateSection, IList parameters)
			: this(baseUrl, defaultSection, alternateSection, parameters, false)
		{
		}

		public ApiRequest(string baseUrl, string defaultSection, string alternateSection, IList parameters, bool secure)
		{
			_baseUrl = baseUrl;
			_alternateSection = alternateSection;
			_defaultSection = defaultSection;
			_parameters = parameters;
			IsSecure = secure;
		}

		public bool IsSecure
		{
			get { return _secure; }
			set { _secure = value; }
		}

		public string[] Files
		{
			get { return _files; }
			set { _files = value; }
		}

		public override string ToString()
		{
			return BuildUrl(false);
		}

		/// <summary>
		/// Appends the chosen section through the BNw format string. It then either swaps the last
		/// character for the Cw string (secure mode with the default section) or appends each
		/// non-empty parameter, and trims trailing '&amp;' characters.
		/// </summary>
		private string BuildUrl(bool useAlternate)
		{
			StringBuilder url = new StringBuilder(_baseUrl);
			url.AppendFormat(StringTable.BNw(), (useAlternate ? _alternateSection : _defaultSection));
			if (IsSecure && !useAlternate)
			{
				// The replace covers only the final character (start Length - 1, count 1).
				url.Replace(StringTable.mv(), StringTable.Cw(), url.Length - 1, 1);
			}
			else
			{
				AppendParameters(url);
			}

			return url.ToString().TrimEnd('&');
		}

		private void AppendParameters(StringBuilder url)
		{
			foreach (QueryParameter param in _parameters)
			{
				// Only an empty value is dropped; a null value is not equal to string.Empty and is
				// still appended.
				if (param.Value != string.Empty)
				{
					url.AppendFormat(StringTable.BNX(), param.Name, param.Value);
				}
			}
		}

		public NameValueCollection ToNameValueCollection()
		{
			NameValueCollection collection = new NameValueCollection();
			// Files must be set before this call, and only its first entry is sent, reduced to the
			// file name.
			if (Files.Length > 0)
			{
				collection.Add(StringTable.BNx(), System.IO.Path.GetFileName(Files[0]));
			}

			foreach (QueryParameter param in _parameters)
			{
				if (param.Value != string.Empty)
				{
					collection.Add(param.Name, param.Value);
				}
			}

			return collection;
		}

		/// <summary>
		/// Updates every parameter whose name matches (ordinal, case-sensitive); an unknown name
		/// neither changes nor adds anything.
		/// </summary>
		public void SetParameter(string name, string value)
		{
			foreach (QueryParameter param in _parameters)
			{
				if (param.Name == name)
				{
					param.Value = value;
				}
			}
		}
	}
}
