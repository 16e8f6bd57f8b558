/*
 * In-memory contact record tied to the subject that owns it. Delete removes it from that owner's
 * contact list.
 */
namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for Contactinfo.
	/// </summary>
	public class ContactInfo : IContactInfo
	{
		private Subject owner;

		/// <summary>
		/// Text and note start empty rather than null.
		/// </summary>
		private string _text="", note="";
		private IContactType _contactType;
		private bool _isPublic;

		public ContactInfo(Subject em)
		{
			owner = em;
		}

		public string text
		{
			get {	return _text; }
			set { _text = value; }
		}

		public string Note
		{
			get { return note; }
			set { note = value; }
		}

		public IContactType ContactType
		{
			get { return _contactType; }
			set { _contactType = value; }
		}

		public bool IsPublic
		{
			get { return _isPublic; }
			set { _isPublic = value; }
		}

		public void Delete()
		{
			// Removes this object from the owner passed to the constructor. Whatever the owner's
			// list does with an absent item applies here.
			owner.ContactInfos.Remove(this);
		}
	}
}
