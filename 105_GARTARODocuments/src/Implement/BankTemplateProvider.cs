/*
 * Resolves bank request templates under <root>/<packetRequest>/bank. Construction checks the
 * folders exist, and GetContentTemplatePath turns a BankCondition into a file path. The base
 * classes then read and wrap that file.
 */
using GARTARO.Documents.Domain;
using GARTARO.Documents.Implement.Html.Base;
using GARTARO.Documents.Utils;
using System.IO;

namespace GARTARO.Documents.Implement
{
  internal class BankTemplateProvider : PacketRequestTemplateProviderBase<BankCondition>
  {
    protected readonly DirectoryInfo BankRequestDirectory;

    #region Cntors
    internal BankTemplateProvider(string templateDirectoryPath, 
      string packetRequestFolder = "packetRequest",
      string bankRequestFolder = "bank")
      : base(templateDirectoryPath, packetRequestFolder)
    {
      // The base constructor has already checked the root and packet folders; this adds the bank
      // folder, so all three must exist.
      BankRequestDirectory = 
        new DirectoryInfo(Path.Combine(templateDirectoryPath, 
          packetRequestFolder, 
          bankRequestFolder));

      if (!BankRequestDirectory.Exists)
        throw new DirectoryNotFoundException();
    }
    #endregion


    /// <summary>
    /// Example: Debtor, RD, UnknownAccounts gives &lt;bank&gt;/debtor/RD/unknownAccounts_RD.html.
    /// Debtor adds no person postfix, and Spouse would give spouses/RD/unknownAccounts_RD_s.html. A
    /// member with no attribute contributes an empty segment.
    /// </summary>
    protected override string GetContentTemplatePath(BankCondition condition)
    {
      return Path.Combine(BankRequestDirectory.FullName,
        condition.PersonTypeFolder.GetFolderName(),
        condition.ProcedureTypeFolder.GetFolderName(),
        condition.BankRequestType.GetFileName(
          condition.ProcedureTypeFolder,
          condition.PersonTypeFolder));
    }
  }
}
