namespace App.Calendar2
{
  /// <summary>
  /// Сохраненное состояние страницы календаря
  /// </summary>
  public class SavedState
  {
    /// <summary>
    /// Null when the page sends no saved state.
    /// </summary>
    public string Title;
    public string Note;
  }
}
