/*
 * Extends a prosecution with the full control person and violation objects and lists the control
 * persons' display names.
 */
using GARTARO.Subsidiary.Data;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Subsidiary.Data
{
    public class ProsecutionFull : Prosecution
    {
        public IList<ControlPerson> ControlPersons { get; set; } = new List<ControlPerson>();
        public IList<Violation> Violations { get; set; } = new List<Violation>();


        public IEnumerable<string> GetControlPersonNames()
        {
            // A null or empty list gives an empty sequence; otherwise the names are filtered
            // lazily, so the list is read only when the result is enumerated.
            if (ControlPersons == null || !ControlPersons.Any())
                return Enumerable.Empty<string>();

            return ControlPersons.Select(c => c.Contact.FullName).Where(c => !string.IsNullOrEmpty(c));
        }
    }
}
