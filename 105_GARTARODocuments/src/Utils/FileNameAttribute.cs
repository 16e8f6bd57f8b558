using System;

namespace GARTARO.Documents.Utils
{
  /// <summary>
  /// Атрибут заполняется только для конечного(или терминального) каталога.
  /// </summary>
  [AttributeUsage(AttributeTargets.Field)]
  internal class FileNameAttribute : Attribute
  {
    internal readonly string FileName;

    internal readonly string Exstension;

    /// <summary>
    /// The extension is appended as given, so it must include its leading dot, as in ".html".
    /// </summary>
    internal FileNameAttribute(string fileName, string exstension)
    {
      FileName = fileName;
      Exstension = exstension;
    }
  }
}
