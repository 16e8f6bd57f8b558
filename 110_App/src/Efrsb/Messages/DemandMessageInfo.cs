/*
 * MessageInfo body for demand messages that holds a DemandCollection through Requests and
 * SetRequests; XmlSerializer does not read or write the private field.
 */
using System;
using System.Xml.Serialization;

namespace Efrsb.Messages
{
	[Serializable]
	[XmlRoot("MessageInfo")]
	public class DemandMessageInfo
	{
		private DemandCollection _requests;

		public DemandCollection Requests()
		{
			return this._requests;
		}

		public void SetRequests(DemandCollection requests)
		{
			this._requests = requests;
		}
	}
}
