namespace OBVEVO.Domain.ManagerProcedure
{
	public enum ProcedureFinishStatus
	{
		/// <summary>
		/// Active is 0, so an unset status reads as active.
		/// </summary>
		Active = 0,
		Completed,
		ProductionFinished,
		// the status the procedure card gives a moved procedure until it is set again
		Unknown = -1,
	}
}
