/*
 * Result of a custom message box: None or one of three buttons.
 */
namespace GARTARO.Data.CS.CustomMessageBox
{
    public enum CustomButtonResult
    {
        None,
        Button1,
        Button2,
        Button3
    }
}
