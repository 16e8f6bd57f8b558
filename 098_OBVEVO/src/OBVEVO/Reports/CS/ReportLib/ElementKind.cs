namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// AUTO is zero, so an element whose Kind is never set counts as AUTO.
	/// </summary>
	public enum ElementKind
	{
		AUTO,
		USER,
		INVISIBLE
	}
}
