/*
 * Reports whether an extension matches any file-type specification among the massa possibilities,
 * ignoring case and surrounding spaces, with or without a leading dot. For example, a spec
 * extension of "abc" accepts " ABC" and ".abc".
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  public abstract class TypeSpecificationStatic
  {
    public static bool IsExtensionOfImport(string extension)
    {
      var ext = extension.Trim().ToLower();
      foreach (var s in Settings.PossibilitiesStatic)
      {
        if (s is FileTypeSpecification)
        {
          var s_ext = (s as FileTypeSpecification).Extension.Trim().ToLower();
          if (ext == s_ext ||
              ext == ("." + s_ext))
          {
            return true;
          }
        }
      }
      return false;
    }
  }
}
