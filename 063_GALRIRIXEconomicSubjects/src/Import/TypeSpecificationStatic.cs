/*
 * Checks whether a file extension belongs to one of the supported import formats.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Summary description for TypeSpecification.
	/// </summary>
	public abstract class TypeSpecificationStatic
	{
    public static bool IsExtensionOfImport(string extension)
    {
      // Both sides are trimmed and lower-cased, and an extension with or without a dot matches.
      // For example, " .XLS" becomes ".xls" and matches a spec extension of "xls" through the "."
      // + ext2 branch. Entries that are not FileTypeSpecification are skipped.
      string ext = extension.Trim().ToLower();
      foreach (object item in Settings.PossibilitiesStatic)
      {
        if (item is FileTypeSpecification)
        {
          string ext2 = (item as FileTypeSpecification).Extension.Trim().ToLower();
          if (ext == ext2 || ext == "." + ext2)
            return true;
        }
      }
      return false;
    }
  }
}
