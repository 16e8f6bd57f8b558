using System.Windows.Forms;

namespace GARTARO.Data.CS.WorkCalendar
{
    /// <summary>
    /// The page object of the work calendar window; the window hands itself in as View.
    /// </summary>
    public interface IWorkCalendarExternal
    {
        Form View { get; set; }
    }
}
