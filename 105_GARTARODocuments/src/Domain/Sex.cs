/*
 * The debtor's sex, with Women = 0 and Men = 1, so default(Sex) is Women.
 */
namespace GARTARO.Documents.Domain
{
  public enum Sex
  {
    Women = 0,
    Men = 1
  }
}
