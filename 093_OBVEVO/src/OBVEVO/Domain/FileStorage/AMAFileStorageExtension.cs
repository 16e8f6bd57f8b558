/*
 * Reads AMAFileStorageAttribute by reflection from the field named by the value's ToString() and
 * exposes its folder name.
 */
using System;
using System.Linq;

namespace OBVEVO.Domain.FileStorage
{
    public static class AMAFileStorageExtension
    {
        /// <summary>
        /// SingleOrDefault gives null when the field has no such attribute and throws if it has
        /// more than one.
        /// </summary>
        public static TAttribute GetAttribute<TAttribute>(this AMAFileStorage val)
            where TAttribute : Attribute
        {
            return val
                .GetType()
                .GetField(val.ToString())
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();
        }

        /// <summary>
        /// Returns an empty string when the attribute is absent or its FolderName is null.
        /// </summary>
        public static string GetFolderName(this AMAFileStorage val)
        {
            return GetAttribute<AMAFileStorageAttribute>(val)?.FolderName ?? string.Empty;
        }
    }
}
