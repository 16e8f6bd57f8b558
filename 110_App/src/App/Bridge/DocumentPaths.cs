/*
 * Converts scan file paths in place between the relative form the repository stores and absolute
 * paths under a scan folder. Empty paths are left alone. Each conversion skips paths already in
 * its target form, so running it twice changes nothing more.
 */
using System;
using System.IO;
using System.Linq;
using App.Resources;
using OBVEVO.Domain.DocumentScans;

#nullable enable
namespace App.Bridge;

internal static class DocumentPaths
{
  public static void CombineDocumentPaths(DocumentScanList? list, string folder)
  {
    if (list == null || list.DocumentsList == null || !list.DocumentsList.Any<DocumentScan>())
      return;
    foreach (DocumentScan scan in list.DocumentsList)
      DocumentPaths.CombineDocumentPath(scan, folder);
  }

  public static void CombineDocumentPath(DocumentScan? scan, string folder)
  {
    if (string.IsNullOrEmpty(scan.FilePath) || Path.IsPathRooted(scan.FilePath))
      return;
    // A relative "x.pdf" becomes the folder joined with "x.pdf".
    scan.FilePath = Path.Combine(folder, scan.FilePath);
  }

  public static void MakePathsRelative(DocumentScanList? list, string folder)
  {
    if (list == null || list.DocumentsList == null || !list.DocumentsList.Any<DocumentScan>())
      return;
    foreach (DocumentScan scan in list.DocumentsList)
      DocumentPaths.MakePathRelative(scan, folder);
  }

  public static void MakePathRelative(DocumentScan? scan, string folder)
  {
    if (string.IsNullOrEmpty(scan.FilePath) || !Path.IsPathRooted(scan.FilePath))
      return;
    // Only a path inside the folder is made relative; a sibling folder whose name begins with the
    // folder's name keeps its full path.
    if (!scan.FilePath.StartsWith(folder.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar, StringComparison.Ordinal))
      return;
    // For folder "D:\data\acc" and path "D:\data\acc\x.pdf", Replace leaves "\x.pdf" and TrimStart
    // gives "x.pdf".
    scan.FilePath = scan.FilePath.Replace(folder, StringTable.ao()).TrimStart(Path.DirectorySeparatorChar);
  }
}
