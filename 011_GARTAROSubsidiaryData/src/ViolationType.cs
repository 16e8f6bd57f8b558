
/*
 * Describes a violation type by id, number, name and law text.
 */
namespace GARTARO.Subsidiary.Data
{
    public class ViolationType
    {
        public int ViolationTypeId { get; set; }
        public string Number { get; set; }
        public string Name { get; set; }
        public string LawText { get; set; }
    }
}
