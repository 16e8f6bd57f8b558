/*
 * Describes one document in a selectable list: its name, whether it is selected or has been
 * opened, and its upload status, each stored under a fixed JSON key.
 */
using Persistence;

namespace Accounts
{
    internal class SelectableFile
    {
        [Newtonsoft.Json.JsonPropertyAttribute("name")]
        public string Name { get; set; }

        /// <summary>
        /// Выбран ли документ в списке.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("isSelected")]
        public bool IsSelected { get; set; }

        /// <summary>
        /// Открывался ли документ.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("isOpened")]
        public bool IsOpened { get; set; }

        /// <summary>
        /// Статус загрузки на сервер.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("fileStatus")]
        public SyncAction FileStatus { get; set; }

        internal SelectableFile()
        {
        }

        internal SelectableFile(string name, bool isSelected = false)
        {
            this.Name = name;
            // The flag only picks FileStatus: true gives Create and false gives NotChanged;
            // IsSelected itself keeps its default false.
            this.FileStatus = isSelected ? SyncAction.Create : SyncAction.NotChanged;
        }
    }
}
