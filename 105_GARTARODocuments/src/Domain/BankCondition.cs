/*
 * Key for choosing a bank request template: the person folder, procedure folder and request type
 * together make its path.
 */
namespace GARTARO.Documents.Domain
{
  public struct BankCondition
  {
    public PersonTypeFolder PersonTypeFolder { get; set; }
    public ProcedureTypeFolder ProcedureTypeFolder { get; set; }
    public BankRequestType BankRequestType { get; set; }
  }
}
