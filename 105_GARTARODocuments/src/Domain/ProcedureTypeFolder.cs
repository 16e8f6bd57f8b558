/*
 * Procedure kinds whose FolderName serves both as a directory and as a file-name postfix.
 */
using GARTARO.Documents.Utils;

namespace GARTARO.Documents.Domain
{
  public enum ProcedureTypeFolder
  {
    None = 0,
    [FolderName("RD")]
    RD = 1,
    [FolderName("RI")]
    RI = 2,
    [FolderName("UD")]
    UD = 3,
  }
}
