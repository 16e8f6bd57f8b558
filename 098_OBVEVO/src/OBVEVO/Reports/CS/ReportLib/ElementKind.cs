namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// AUTO is zero, so an element whose Kind is never set counts as AUTO.
	/// </summary>
	public enum ElementKind
	{
		AUTO,
		USER,
		INVISIBLE,
		// The kinds the report elements of OBVEVO.Reports (100) name; the library treats them like AUTO.
		None,
		Simple,
		Element,
		Entry,
		Def,
		tag,
		Block,
		Body,
		Group,
		Grouping,
		List,
		Table
	}
}
