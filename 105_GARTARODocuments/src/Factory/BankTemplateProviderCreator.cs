/*
 * Factory that yields a bank template provider over the given template root. The bank subfolder
 * stays at its default, and construction throws if any directory is missing.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Implement;

namespace GARTARO.Documents.Factory
{
  public class BankTemplateProviderCreator : TemplateProviderCreator<BankCondition>
  {
    public override IPacketRequestProvider<BankCondition> CreateTemplateProvider(string templateDirectoryPath, 
      string packetRequestFolder = "packetRequest")
    {
      return new BankTemplateProvider(templateDirectoryPath, packetRequestFolder);
    }
  }
}
