/*
 * Describes one selectable file type; ToString returns DisplayName, which a list shows as the
 * item's text.
 */
namespace App.Access {
    /// <summary>
    /// Тип файла
    /// </summary>
    public class FileType {
        public int Id;
        public string DisplayName;
        public string Extension;
        public string Description;
        public FileType(int id, string displayName, string extension, string description) {
            this.Id = id;
            DisplayName = displayName;
            // Upper-cased to match the upper-cased path extensions that FileSelectionPanel
            // compares it with.
            this.Extension = extension.ToUpper();
            this.Description = description;
        }
        public override string ToString() {
            return DisplayName;
        }
    }
}
