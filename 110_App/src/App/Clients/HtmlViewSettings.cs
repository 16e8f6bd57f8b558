using App.Resources;

namespace App.Clients
{
  /// <summary>
  /// Настройки, за которыми следит страница календаря
  /// </summary>
  public
  class HtmlViewSettings : gartaro.datamart.StaticHtmlSettings
  {
    public bool ShowHeader;
    public bool ShowFooter;
    public string[] StyleSheets;
    public string[] Scripts;
    public string[] HiddenRegions;
    public string[] HiddenYears;
    /// <summary>
    /// Шаблон страницы
    /// </summary>
    public string Template = StringTable.LocalText594();
  }
}
