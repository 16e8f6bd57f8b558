/*
 * Serializable publication with string case number, sender, type id and content, plus structured
 * raw_data from PublicationData.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class Publication
    {
        public string case_number { get; set; }
        public string from { get; set; }
        public string publication_type_id { get; set; }
        public string content { get; set; }
        public PublicationData raw_data { get; set; }
    }
}
