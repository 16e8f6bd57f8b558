/*
 * Preview document header: its type plus a nested list of strings whose inner lists are not
 * required to share a length.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.ManagerReportPreview
{
    [Serializable]
    public class PreviewHeaderInfo
    {
        [JsonProperty("headerType")]
        public HeaderDocumentType HeaderType { get; set; }
        [JsonProperty("headerData")]
        public List<List<string>> HeaderData { get; set; }
    }
}
