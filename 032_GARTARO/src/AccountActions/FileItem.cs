/*
 * Represents one attached file by name, with selection and opened flags and a change status, all
 * mapped to camelCase JSON keys.
 */
namespace AccountActions
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;

    internal class FileItem
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("isSelected")]
        public bool IsSelected { get; set; }

        [JsonProperty("isOpened")]
        public bool IsOpened { get; set; }

        [JsonProperty("fileStatus")]
        public GARTARO.Data.CS.AttachedFile.FileStatus FileStatus { get; set; }

        internal FileItem()
        {

        }

        internal FileItem(string fileName, bool isCreate = false)
        {
            Name = fileName;
            // A new file is marked Create and any other file NotChange, so FileItem("a.pdf") gets
            // NotChange.
            FileStatus = isCreate ? GARTARO.Data.CS.AttachedFile.FileStatus.Create : GARTARO.Data.CS.AttachedFile.FileStatus.NotChange;
        }
    }
}
