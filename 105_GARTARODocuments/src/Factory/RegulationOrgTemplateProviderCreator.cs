/*
 * Factory that yields a regulation-organisation template provider over the given template root.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Implement;

namespace GARTARO.Documents.Factory
{
  public class RegulationOrgTemplateProviderCreator : TemplateProviderCreator<RegulationOrgCondition>
  {
    public override IPacketRequestProvider<RegulationOrgCondition> CreateTemplateProvider(string templateDirectoryPath,
      string packetRequestFolder = "packetRequest")
    {
      // The organisation subfolder stays at "regulationOrg". Construction throws
      // DirectoryNotFoundException if the root, packet or organisation folder is missing.
      return new RegulationOrgTemplateProvider(templateDirectoryPath, packetRequestFolder);
    }
  }
}
