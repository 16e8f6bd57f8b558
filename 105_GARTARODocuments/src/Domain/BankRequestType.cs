/*
 * Bank request kinds; the FileName attribute gives each template's base file name and extension.
 */
using GARTARO.Documents.Utils;

namespace GARTARO.Documents.Domain
{
  public enum BankRequestType
  {
    None,

    [FileName("unknownAccounts", ".html")]
    UnknownAccounts
  }
}
