/*
 * Organizational form code and name. Both are set by the constructor and are read-only afterwards.
 */
namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for OrganizationalForm.
	/// </summary>
	public class OrganizationalForm : IOrganizationalForm
	{
		private string _OKOPF;
		private string _Name;
		public OrganizationalForm(string _OKOPF, string _Name)
		{
			this._OKOPF = _OKOPF;
			this._Name = _Name;
		}
		#region IOrganizationalForm Members

		public string OKOPF
		{
			get
			{
				return _OKOPF;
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
