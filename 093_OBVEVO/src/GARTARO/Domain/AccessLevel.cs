namespace GARTARO.Domain
{
	/// <summary>
	/// User.AccessLevel outside the enterprise edition. Superuser is 1, the administrator level
	/// UserList.accesslevel stores; the order follows the roles of the working groups.
	/// </summary>
	public enum AccessLevel
	{
		Superuser = 1,
		Leader = 2,
		Manager = 3,
		RegistratorManagerProcedures = 4,
		Lawyer = 5
	}
}
