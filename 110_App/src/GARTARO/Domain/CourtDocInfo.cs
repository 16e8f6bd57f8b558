/*
 * Describes a court document linked to a ManprocId and case number: its type, name, publish date,
 * file path, whether it sits in file storage, and whether its claims have been saved.
 */
using System;

namespace GARTARO.Domain
{
    public class CourtDocInfo
    {
        public Guid ID { get; set; }

        public int Type { get; set; }

        public string Name { get; set; }

        public DateTime PublishDate { get; set; }

        public int IncludeType { get; set; }

        public string FilePath { get; set; }

        public Guid ManprocId { get; set; }

        public string CaseNumber { get; set; }

        public bool InFileStorage { get; set; }

        public Guid CaseBookDocId { get; set; }

        public bool IsClaimsSaved { get; set; }
    }
}
