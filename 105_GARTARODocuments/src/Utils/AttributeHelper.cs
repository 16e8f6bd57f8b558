/*
 * Reads a FolderName or FileName attribute from an enum member by finding the field of that name
 * through reflection.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GARTARO.Documents.Utils
{
  internal static class AttributeHelper
  {
    internal static FolderNameAttribute GetFolderAttribute(this Enum val)
    {
      return GetAttribute<FolderNameAttribute>(val);
    }

    internal static FileNameAttribute GetFileAttribute(this Enum val)
    {
      return GetAttribute<FileNameAttribute>(val);
    }

    private static TAttribute GetAttribute<TAttribute>(this Enum value)
      where TAttribute : Attribute
    {
      var enumType = value.GetType();
      // A value with no named member, such as an undefined flag combination, gives a null name,
      // and GetField then throws ArgumentNullException.
      var name = Enum.GetName(enumType, value);
      return enumType
        .GetField(name)         
        .GetCustomAttributes(false)
        .OfType<TAttribute>()
        .SingleOrDefault();
    }
  }
}
