using System.Collections.Generic;
using System.Linq;

namespace valvinia.bend {
  /// <summary>
  /// Базовый класс для параметров, которые могут передаваться из командной строки или из XML конфига запуска
  /// </summary>
  public class Args {

    /// <summary>
    /// Base version ignores all arguments; subclasses read the keys they need.
    /// </summary>
    public virtual void fill_from(Dictionary<string,string> url_args) {
    }

    /// <summary>
    /// Creates TArgs through its parameterless constructor, then lets the subclass fill itself from
    /// the dictionary.
    /// </summary>
    public static TArgs from<TArgs>(Dictionary<string, string> url_args) where TArgs : Args, new() {
      var args = new TArgs();
      args.fill_from(url_args);
      return args;
    }
  }

}
