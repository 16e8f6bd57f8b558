namespace GALRIRIX.Merger
{
	/// <summary>
	/// Возможные варианты решения по конфликтному полю
	/// </summary>
	public enum ConflictDecision
	{
		/// <summary>
		/// Each field row carries one of these outcomes.
		/// </summary>
		Merge,
		Add,
		Ignore,
		Conflicted,
		Equal
	}
}
