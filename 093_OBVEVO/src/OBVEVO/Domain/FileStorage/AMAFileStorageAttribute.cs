/*
 * Attribute carrying a folder name, empty when built with the parameterless constructor; only the
 * constructors assign it.
 */
using System;

namespace OBVEVO.Domain.FileStorage
{
    public class AMAFileStorageAttribute : Attribute
    {
        public string FolderName { get; private set; }

        public AMAFileStorageAttribute()
        {
            FolderName = string.Empty;
        }

        public AMAFileStorageAttribute(string folderName)
        {
            FolderName = folderName;
        }
    }
}
