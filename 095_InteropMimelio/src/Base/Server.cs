/*
 * Holds a server address as a settable string, with no validation.
 */
namespace Interop.Mimelio.Base
{
  public class Server
  {
    public string Url { get; set; }
  }
}
