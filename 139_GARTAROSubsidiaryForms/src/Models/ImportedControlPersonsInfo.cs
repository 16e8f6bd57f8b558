/*
 * Groups a bool result, a list of ControlPerson records and an error reason string.
 */
using GARTARO.Subsidiary.Data;
using System.Collections.Generic;

namespace GARTARO.Subsidiary.Forms.Models
{
    class ImportedControlPersonsInfo
    {
        public bool Result { get; set; }
        public IList<ControlPerson> ControlPersons { get; set; }
        public string ErrorReason { get; set; }
    }
}
