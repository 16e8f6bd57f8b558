namespace GARTARO.Data.CS.Documents.HtmlToDocument.Interface
{
    /// <summary>
    /// Supplies one HTML document's data as JSON and where it is stored; BaseHtmlContentController
    /// implements it for each document kind.
    /// </summary>
    public interface IHtmlContentController
    {
        IDocumentPathGenerator PathGenerator { get; }
        string GetItemsJsonForDocument();
        string GetStaticDataJsonForDocument();
    }

    /// <summary>
    /// The file paths of a generated document: in the procedure's file storage and in the temporary folder.
    /// </summary>
    public interface IDocumentPathGenerator
    {
        string GetFileStoragePath(string extension);
        string GetTempStoragePath(string extension);
    }
}
