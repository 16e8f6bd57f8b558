/*
 * Describes one document type; the JsonProperty names make the serialized keys text, type and
 * documentName.
 */
using Newtonsoft.Json;
using System;

namespace GARTARO.FileStore.Core
{
    internal class DocumentTypeInfo
    {
		[JsonProperty("text")]
		public string Text { get; set; }
		[JsonProperty("type")]
		public string Type { get; set; }
		[JsonProperty("documentName")]
		public string DocumentFileName { get; set; }
    }
}
