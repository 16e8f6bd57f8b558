namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public enum AccountsReceivableStatuses
	{
		/// <summary>
		/// Unknown is -1, so the default 0 means NotPayed, not Unknown.
		/// </summary>
		Unknown = -1,

		NotPayed = 0,

		Collected = 1,

		WrittenOff = 2,

		Sold = 3,

		OwnedByMortgagee = 4,

		// the status whose choice the personal item page reports (PP_dz_operated)
		Operated = 5
	}
}
