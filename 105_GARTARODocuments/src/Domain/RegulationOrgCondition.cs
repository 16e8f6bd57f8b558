/*
 * Key for choosing a regulation-organisation template: the person folder, procedure folder and
 * organisation type together make its path.
 */
namespace GARTARO.Documents.Domain
{
  public struct RegulationOrgCondition
  {
    public PersonTypeFolder PersonTypeFolder { get; set; }
    public ProcedureTypeFolder ProcedureTypeFolder { get; set; }
    public RegulationOrgType RegulationOrgType { get; set; }
  }
}
