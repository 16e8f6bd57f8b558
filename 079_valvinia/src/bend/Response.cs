namespace valvinia.bend {

  /// <summary>
  /// Ответ ajax сервера
  /// </summary>
  public class Response {

    public bool ok;
    public string message;
    
    /// <summary>
    /// Builds a typed response with ok set and message left null.
    /// </summary>
    public static Response create_ok() {
      return new Response() { ok = true };
    }

    /// <summary>
    /// Признак того, что всё-таки был обработан исходный запрос. Важно проверять именно этот (или эквивалентный ему) признак, 
    /// потому что любой другой может получиться по ошибке, из-за того, что исходный запрос не предназначался обработчику
    /// или из-за каких-то иных факторов внешней среды. 
    /// 
    /// </summary>
    /// <returns></returns>
    public static dynamic create_dynamic_ok() {
      // ExpandoObject lets a handler add further fields to the reply beside ok without declaring a
      // type.
      dynamic res = new System.Dynamic.ExpandoObject();
      res.ok = true;
      return res;
    }
        
      
    /// <summary>
    /// The message is stored as given; null is not rejected.
    /// </summary>
    public static Response create_fail(string message) {
      return new Response() { ok = false, message = message };
    }

  }

}
