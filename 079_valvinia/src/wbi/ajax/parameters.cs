namespace valvinia.wbi.ajax {

  /// <summary>
  /// Представляет разобранную строку запроса на image http GET ответ
  /// </summary>
  public class parameters {
    /// <summary>
    /// Plain data holder; the task type derives from it, so a task can be handed to an Execute
    /// delegate as its parameters.
    /// </summary>
    public string http_method;
    public string url; // полный адрес запроса без парамеров, но с их количеством (в скобках)
    public object post_data; // тело пост-запроса 
  }

}
