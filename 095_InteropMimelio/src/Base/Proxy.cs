/*
 * Sealed class with only an empty constructor, separate from IWebProxy.
 */
namespace Interop.Mimelio.Base
{
  public sealed class Proxy
  {
    public Proxy()
    {
    }
  }
}
