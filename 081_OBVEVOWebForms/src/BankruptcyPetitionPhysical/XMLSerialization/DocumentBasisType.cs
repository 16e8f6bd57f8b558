/*
 * Holds a document's name, date and number; ImmovableBase and SharesData use it as a basis.
 */
using System;

namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class DocumentBasisType
    {
        public string DocumentName { get; set; }

        public DateTime DocumentDate { get; set; }

        public string DocumentNumber { get; set; }
    }
}
