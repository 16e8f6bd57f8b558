/*
 * MessageInfo body for decrees that holds one ClaimCollection through Decree and SetDecree;
 * XmlSerializer does not map a private field reached through methods.
 */
using System;
using System.Xml.Serialization;

namespace Efrsb.Messages
{
	[Serializable]
	[XmlRoot("MessageInfo")]
	public class DecreeInfo
	{
		private ClaimCollection _decree;

		public ClaimCollection Decree()
		{
			return this._decree;
		}

		public void SetDecree(ClaimCollection decree)
		{
			this._decree = decree;
		}
	}
}
