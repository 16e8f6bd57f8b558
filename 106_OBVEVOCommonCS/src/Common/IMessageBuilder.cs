/*
 * Contract for objects that expose the message they build as read-only text.
 */
namespace OBVEVO.Common.CS.Common
{
  public interface IMessageBuilder
  {
    string MessageText {get;}
  }
}
