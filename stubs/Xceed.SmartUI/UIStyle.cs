// Stand-in for Xceed.SmartUI (Xceed SmartUI for WinForms, commercial):
// the style names the callers set; the stand-in draws every style the same plain way.
namespace Xceed.SmartUI.UIStyle
{
    public enum UIStyle
    {
        Custom,
        Flat,
        WindowsClassic,
        WindowsXP,
        Office2003,
        Office2007,
        System
    }

    /// <summary>Parts of a theme that SmartPaint.DrawThemePart draws.</summary>
    public enum ThemePart
    {
        None,
        TextBox,
        LineNumberDivider,
        MenuItemSelectedArrow,
        ExplorerBarFolderCollapsedNew
    }
}
