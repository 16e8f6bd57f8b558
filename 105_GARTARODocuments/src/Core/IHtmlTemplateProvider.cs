/*
 * Extends the template contract with the HTML pieces a full document is built from, with the body
 * chosen by condition.
 */
namespace GARTARO.Documents.Core
{
  public interface IHtmlTemplateProvider<T> : ITemplateProvider<T>
  {
    string Header { get; }

    string Style { get; }

    string LineBreak { get; }

    string Footer { get; }

    string GetBody(T condition);
  }
}
