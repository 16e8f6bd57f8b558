using System;

namespace OBVEVO.Domain.FileStorage
{
    /// <summary>
    /// Marks AMAFileStorage members with the folder their files are copied to.
    /// </summary>
    public class AMAFileStorageAttribute : Attribute
    {
        /// <summary>
        /// Наименование папки для копирования файлоы
        /// </summary>
        public string FolderName { get; private set; }

        /// <summary>
        /// Without an argument the folder is an empty string, never null.
        /// </summary>
        public AMAFileStorageAttribute()
        {
            FolderName = string.Empty;
        }
        /// <param name="folderName"> Задать папку для копирования</param>
        public AMAFileStorageAttribute(string folderName)
        {
            FolderName = folderName;
        }
    }
}
