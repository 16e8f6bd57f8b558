/*
 * Ownership form code and name. Both are set by the constructor and are read-only afterwards.
 */
namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for OwnershipForm.
	/// </summary>
	public class OwnershipForm : IOwnershipForm
	{
		private string _OKFS;
		private string _Name;
		public OwnershipForm(string _OKFS, string _Name)
		{
			this._OKFS = _OKFS;
			this._Name = _Name;
		}
		#region IOwnershipForm Members

		public string OKFS
		{
			get
			{
				return _OKFS;
			}
		}

		public string Name
		{
			get
			{
				return _Name;
			}
		}

		#endregion
	}
}
