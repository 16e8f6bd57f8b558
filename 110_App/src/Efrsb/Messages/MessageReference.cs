/*
 * Pairs a reference number with a reference kind; each string sits in a private field, read by its
 * getter method and replaced by its Set method.
 */
namespace Efrsb.Messages
{
	public class MessageReference
	{
		private string _referenceNumber;
		private string _referenceKind;

		public string ReferenceNumber()
		{
			return this._referenceNumber;
		}

		public void SetReferenceNumber(string referenceNumber)
		{
			this._referenceNumber = referenceNumber;
		}

		public string ReferenceKind()
		{
			return this._referenceKind;
		}

		public void SetReferenceKind(string referenceKind)
		{
			this._referenceKind = referenceKind;
		}
	}
}
