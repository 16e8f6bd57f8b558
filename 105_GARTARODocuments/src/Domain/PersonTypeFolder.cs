/*
 * Flag values saying whose data a template covers. Single persons map to their own folders, and
 * each combination maps to the shared union folder.
 */
using GARTARO.Documents.Utils;
using System;

namespace GARTARO.Documents.Domain
{
  [Flags]
  public enum PersonTypeFolder
  {
    None = 0,
    /// <summary>
    /// Название каталога. FolderName
    /// </summary>
    [FolderName("debtor")]
    Debtor = 1,
    [FolderName("spouses")]
    Spouse = 2,
    [FolderName("child")]
    Child = 4,

    /// <summary>
    /// The value is the OR of its members: Debtor 1 | Spouse 2 = 3.
    /// </summary>
    [FolderName("union")]
    DebtorSpouse = 3,
    [FolderName("union")]
    DebtorChild = 5,
    [FolderName("union")]
    SpouseChild = 6,
    [FolderName("union")]
    DebtorSpouseChild = 7,
  }
}
