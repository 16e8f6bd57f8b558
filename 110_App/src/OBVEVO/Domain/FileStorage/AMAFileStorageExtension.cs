/*
 * Reads the AMAFileStorageAttribute by reflection from the field named by the value's ToString().
 * GetFolderName returns that attribute's folder name, or an empty string when the field has no
 * attribute.
 */
using OBVEVO.Domain.FileStorage;
using System;
using System.Linq;

namespace OBVEVO.Domain.FileStorage
{
    public static class AMAFileStorageExtension
    {
        public static TAttribute GetAttribute<TAttribute>(this AMAFileStorage val) where TAttribute : Attribute
        {
            return val.GetType().GetField(val.ToString()).GetCustomAttributes(false)
               .OfType<TAttribute>().SingleOrDefault();
        }

        public static string GetFolderName(this AMAFileStorage val)
        {
            return GetAttribute<AMAFileStorageAttribute>(val)?.FolderName ?? string.Empty;
        }
    }
}
