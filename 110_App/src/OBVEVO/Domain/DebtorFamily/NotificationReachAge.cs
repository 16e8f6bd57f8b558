namespace OBVEVO.Domain.DebtorFamily
{
	/// <summary>
	/// Достижение определенного возраста ребенком
	/// </summary>
	public enum NotificationReachAge : byte
	{
		NoNotify = 0,
		/// <summary>
		/// The values are codes, not ages: Age18 is 1 and Age23 is 2.
		/// </summary>
		Age18 = 1,
		Age23 = 2
	}
}
