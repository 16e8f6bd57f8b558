namespace GARTARO.Documents.Core
{
  /// <summary>
  /// Для поставки шаблона конкретного запроса на управление.
  /// </summary>
  public interface ITemplateProvider<T>
  {
    /// <summary>
    /// Returns the full HTML page for the condition.
    /// </summary>
    string GetTemplate(T condition);

    bool IsAvailable(T condition);
  }
}
