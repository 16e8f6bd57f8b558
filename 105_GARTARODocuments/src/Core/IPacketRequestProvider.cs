/*
 * Adds shared template-function markup to the HTML template provider contract.
 */
namespace GARTARO.Documents.Core
{
  public interface IPacketRequestProvider<T> : IHtmlTemplateProvider<T>
  {
    string TemplateFunctions { get; }
  }
}
