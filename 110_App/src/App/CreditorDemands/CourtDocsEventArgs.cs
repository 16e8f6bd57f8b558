/*
 * Carries a set of court documents and the case reference they belong to through an event.
 * DocumentCount enumerates Documents on every read, so a lazy sequence is run again each time; a
 * null Documents gives 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain;

namespace App.CreditorDemands
{
    public class CourtDocsEventArgs : EventArgs
    {
        public IEnumerable<CourtDocInfo> Documents { get; set; }

        public string CaseReference { get; set; }

        public int DocumentCount
        {
            get
            {
                if (Documents != null)
                    return Documents.Count();

                return 0;
            }
        }

        public CourtDocsEventArgs(IEnumerable<CourtDocInfo> documents, string caseReference)
        {
            Documents = documents;
            CaseReference = caseReference;
        }
    }
}
