/*
 * Kinds of import source, with explicit numeric values starting at 1.
 */
namespace GALRIRIX.Economic.Import
{
	public enum SourceType 
	{
		CSV = 1,
		XML = 2,
		XLS = 3,
		r1C77 = 4,
		r1С80 = 5,
		r1C81 = 6,
		OpenOfficeScv = 7,
		Other = 8,
	    CSV_AO = 9
	}
}
