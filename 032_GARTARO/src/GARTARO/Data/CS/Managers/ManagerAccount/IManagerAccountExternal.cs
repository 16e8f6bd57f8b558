namespace GARTARO.Data.CS.Managers.ManagerAccount
{
    using System.Windows.Forms;

    /// <summary>
    /// The page object of the manager account window; the window hands itself in as View.
    /// </summary>
    public interface IManagerAccountExternal
    {
        Form View { get; set; }
    }
}
