/*
 * Resolves regulation-organisation templates under <root>/<packetRequest>/regulationOrg. The
 * constructor checks the folders exist, and GetContentTemplatePath builds each file path from a
 * RegulationOrgCondition. The base classes read and wrap that file.
 */
using GARTARO.Documents.Domain;
using GARTARO.Documents.Implement.Html.Base;
using GARTARO.Documents.Utils;
using System.IO;

namespace GARTARO.Documents.Implement
{
  internal class RegulationOrgTemplateProvider : PacketRequestTemplateProviderBase<RegulationOrgCondition>
  {
    protected readonly DirectoryInfo RegulationOrgDirectory;

    #region Cntors
    internal RegulationOrgTemplateProvider(string templateDirectoryPath, 
      string packetRequestFolder = "packetRequest",
      string regulationOrgFolder = "regulationOrg")
      : base(templateDirectoryPath, packetRequestFolder)
    {
      // The base constructor has already checked the root and packet folders; this adds the
      // organisation folder.
      RegulationOrgDirectory = 
        new DirectoryInfo(Path.Combine(templateDirectoryPath, 
        packetRequestFolder, 
        regulationOrgFolder));
      if (!RegulationOrgDirectory.Exists)
        throw new DirectoryNotFoundException();
    }
    #endregion


    /// <summary>
    /// Example: Spouse, RI, Administration gives spouses/RI/admin_RI_s.html. DebtorChild, UD, EGRN
    /// gives union/UD/egrn_UD_u.html, because every combination shares the union folder and the
    /// "_u" postfix.
    /// </summary>
    protected override string GetContentTemplatePath(RegulationOrgCondition condition)
    {
      return Path.Combine(RegulationOrgDirectory.FullName,
        condition.PersonTypeFolder.GetFolderName(),
        condition.ProcedureTypeFolder.GetFolderName(),
        condition.RegulationOrgType.GetFileName(
          condition.ProcedureTypeFolder,
          condition.PersonTypeFolder));
    }
  }
}
