/*
 * Read-write flags choosing which field rows and columns are shown and whether key fields are
 * editable.
 */
namespace GALRIRIX.Merger
{
    public interface IViewFieldsSettings
    {
	    bool	ShowInfill		{ get; set; }
	    bool	ShowAbsent		{ get; set; }
	    bool	ShowEmpty		{ get; set; }
	    bool	ShowEqual		{ get; set; }
	    bool	EditKeyFields	{ get; set; }
	    bool	ShowNewColumn	{ get; set; }
    }
}
