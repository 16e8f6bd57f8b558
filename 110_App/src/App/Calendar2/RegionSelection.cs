namespace App.Calendar2
{
  /// <summary>
  /// Регион, выбранный на странице календаря
  /// </summary>
  public class RegionSelection
  {
    /// <summary>
    /// Filled from the page's JSON when the user confirms a choice.
    /// </summary>
    public string RegionCode;
    public string RegionName;
    public string SourceUrl;
  }
}
