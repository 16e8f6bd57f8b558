using System;

namespace GARTARO.Documents.Utils
{
  /// <summary>
  /// Атрибут заполняется только для конечного(или терминального) каталога.
  /// </summary>
  [AttributeUsage(AttributeTargets.Field)]
  internal class FolderNameAttribute : Attribute
  {
    internal readonly string FolderName;

    /// <summary>
    /// Several members may share one folder name; all union combinations map to "union".
    /// </summary>
    internal FolderNameAttribute(string folderName)
    {
      FolderName = folderName;
    }
  }
}
