/*
 * Holds settings for a report as get/set method pairs over private fields. These cover enabled,
 * hidden and locked flags, an owning catalog, a selection handler, a component lookup, and title,
 * caption, tooltip, category, label and description strings. A new instance starts with the
 * string-table default caption, locked set to true and an empty tooltip. Enabled and hidden start
 * false, and every other reference and string starts null until set.
 */
using App.Import2;
using App.Resources;

namespace App.Formats2;

public class ReportSettings : IConfigurationSettings
{
    public ReportSettings()
    {
        Caption(StringTable.DefaultSettingsCaption());
        // Settings start locked, so a caller must call IsLocked(false) to unlock them.
        IsLocked(true);
        Tooltip(string.Empty);
    }

    private bool isEnabled;
    private bool isHidden;
    /// <summary>
    /// Stored only; nothing in this class reads owner, handler or mode beyond returning them.
    /// </summary>
    private IRegistryCatalog owner;
    private ISelectionHandler handler;
    private IComponentLookup mode;

    public bool IsEnabled()
    {
        return isEnabled;
    }

    public void IsEnabled(bool value)
    {
        isEnabled = value;
    }

    public bool IsHidden()
    {
        return isHidden;
    }

    public void IsHidden(bool value)
    {
        isHidden = value;
    }

    public IRegistryCatalog Owner()
    {
        return owner;
    }

    public void Owner(IRegistryCatalog value)
    {
        owner = value;
    }

    public ISelectionHandler Handler()
    {
        return handler;
    }

    public void Handler(ISelectionHandler value)
    {
        handler = value;
    }

    public IComponentLookup Mode()
    {
        return mode;
    }

    public void Mode(IComponentLookup value)
    {
        mode = value;
    }

    private string title;
    private string caption;
    private string tooltip;
    private string category;
    private string label;
    private string description;
    private bool isLocked;

    public string Title()
    {
        return title;
    }

    public void Title(string value)
    {
        title = value;
    }

    public string Caption()
    {
        return caption;
    }

    public void Caption(string value)
    {
        caption = value;
    }

    public string Tooltip()
    {
        return tooltip;
    }

    public void Tooltip(string value)
    {
        tooltip = value;
    }

    public string Category()
    {
        return category;
    }

    public void Category(string value)
    {
        category = value;
    }

    public string Label()
    {
        return label;
    }

    public void Label(string value)
    {
        label = value;
    }

    public string Description()
    {
        return description;
    }

    public void Description(string value)
    {
        description = value;
    }

    public bool IsLocked()
    {
        return isLocked;
    }

    public void IsLocked(bool value)
    {
        isLocked = value;
    }
}
