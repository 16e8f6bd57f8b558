using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels.Ipc;

namespace valvinia.bend.safe {

  /// <summary>
  /// Связанный с сервером текущий локальный час (при клиинтезированном тестировании)
  /// </summary>
  public static class DateTime {

    /// <summary>
    /// While null, Now falls back to the system clock; assigning a provider redirects every caller
    /// of Now.
    /// </summary>
    public static ITimeProvider Provider;

    public static System.DateTime Now {
      get {
        // Read once per call, so swapping Provider takes effect on the next read.
        return Provider == null ? System.DateTime.Now : Provider.Now();
      }
    }

  }
}
