/*
 * Holds the settings for a connection as six string properties. Each property is a plain get/set
 * over its own private field, with no checks, defaults or conversion, so every value starts as
 * null.
 */
namespace App.ClaimQueries
{
	public class ConnectionSettings
	{
		private string host;

		private string port;

		private string user;

		private string password;

		private string database;

		private string timeout;

		public string Host
		{
			get
			{
				return this.host;
			}
			set
			{
				this.host = value;
			}
		}

		/// <summary>
		/// Port is kept as text and nothing here parses it, so a non-numeric or null value is
		/// stored unchanged.
		/// </summary>
		public string Port
		{
			get
			{
				return this.port;
			}
			set
			{
				this.port = value;
			}
		}

		public string User
		{
			get
			{
				return this.user;
			}
			set
			{
				this.user = value;
			}
		}

		public string Password
		{
			get
			{
				return this.password;
			}
			set
			{
				this.password = value;
			}
		}

		public string Database
		{
			get
			{
				return this.database;
			}
			set
			{
				this.database = value;
			}
		}

		public string Timeout
		{
			get
			{
				return this.timeout;
			}
			set
			{
				this.timeout = value;
			}
		}
	}
}
