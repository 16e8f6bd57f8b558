/*
 * Pairs a row id with a file path string, mapped to the columns id and file_path.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class CourtDocumentPath
    {
        [MapToField("id")]
        public Guid ID { get; set; }

        [MapToField("file_path")]
        public string FilePath { get; set; }
    }
}
