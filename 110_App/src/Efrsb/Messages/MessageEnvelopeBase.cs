/*
 * Shared envelope state for MessageData documents: code, version, comment, creation time, source
 * and source id. Each value is kept in a private field behind a getter method and a Set method, so
 * XmlSerializer leaves all of them out of the XML.
 */
using System;

namespace Efrsb.Messages
{
	public class MessageEnvelopeBase
	{
		private string _code;
		/// <summary>
		/// Null until SetVersion supplies a value.
		/// </summary>
		private int? _version;
		private string _comment;
		/// <summary>
		/// Reads as DateTime.MinValue until SetCreatedAt is called.
		/// </summary>
		private DateTime _createdAt;
		private string _source;
		/// <summary>
		/// Null until SetSourceId supplies a value.
		/// </summary>
		private Guid? _sourceId;

		public string Code()
		{
			return this._code;
		}

		public void SetCode(string code)
		{
			this._code = code;
		}

		public int? Version()
		{
			return this._version;
		}

		public void SetVersion(int? version)
		{
			this._version = version;
		}

		public string Comment()
		{
			return this._comment;
		}

		public void SetComment(string comment)
		{
			this._comment = comment;
		}

		public DateTime CreatedAt()
		{
			return this._createdAt;
		}

		public void SetCreatedAt(DateTime createdAt)
		{
			this._createdAt = createdAt;
		}

		public string Source()
		{
			return this._source;
		}

		public void SetSource(string source)
		{
			this._source = source;
		}

		public Guid? SourceId()
		{
			return this._sourceId;
		}

		public void SetSourceId(Guid? sourceId)
		{
			this._sourceId = sourceId;
		}
	}
}
