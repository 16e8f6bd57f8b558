/*
 * Base for packet-request providers, which share a header, styles and template functions kept in
 * one packet folder. The constructor checks the packet folder exists and fixes the three shared
 * file locations without checking them. Each property read goes through FileReadHelper, and
 * GetTemplate concatenates the pieces around the condition-specific body.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Utils;
using System.IO;

namespace GARTARO.Documents.Implement.Html.Base
{
  internal abstract class PacketRequestTemplateProviderBase<T>
    : HtmlTemplateProviderBase<T>,
    IPacketRequestProvider<T>
  {
    #region Constants

    /// <summary>
    /// These three names are fixed; only the folder holding them can change.
    /// </summary>
    private const string HEADER_FILENAME = "headerForWord.html";
    private const string STYLES_FILENAME = "styles.html";
    private const string TEMPLATE_FUNCTIONS_FILENAME = "templateFunctions.html";

    /// <summary>
    /// Closes the head opened in the header file and opens the body, so the header must leave head
    /// open and the footer must close body and html.
    /// </summary>
    private const string END_HEAD_START_BODY = "</head><body>";

    #endregion

    #region Fields

    protected readonly DirectoryInfo PacketRequestDirectory;

    /// <summary>
    /// Заголовок в папке с темплейтами.
    /// </summary>
    protected readonly FileInfo HeaderFileInfo;

    /// <summary>
    /// Файлы для записи стилей в тег head.
    /// </summary>
    protected readonly FileInfo StyleFileInfo;

    /// <summary>
    /// Функции для шаблонов.
    /// </summary>
    protected readonly FileInfo TemplateFunctionFileInfo;
    #endregion

    #region Cntors

    protected PacketRequestTemplateProviderBase(string templateDirectoryPath,
      string packetRequestFolder = "packetRequest")
      : base(templateDirectoryPath)
    {
      // The root folder itself was already checked by the base constructor.
      PacketRequestDirectory = new DirectoryInfo(Path.Combine(templateDirectoryPath, packetRequestFolder));
      if (!PacketRequestDirectory.Exists)
        throw new DirectoryNotFoundException();

      var packetRequestPath = PacketRequestDirectory.FullName;

      // A missing file here is not fatal: reading it logs an error and yields an empty string.
      HeaderFileInfo = new FileInfo(Path.Combine(packetRequestPath, HEADER_FILENAME));
      StyleFileInfo = new FileInfo(Path.Combine(packetRequestPath, STYLES_FILENAME));
      TemplateFunctionFileInfo = new FileInfo(Path.Combine(packetRequestPath, TEMPLATE_FUNCTIONS_FILENAME));
    }
    #endregion

    #region Overriden And IPacketProvider realization
    /// <summary>
    /// Read on each access; repeated reads within 30 seconds are served from the cache.
    /// </summary>
    public override string Header
    {
      get { return FileReadHelper.GetFileContent(HeaderFileInfo); }
    }

    public override string Style
    {
      get { return FileReadHelper.GetFileContent(StyleFileInfo); }
    }

    /// <summary>
    /// Not part of GetTemplate's output, so callers must insert it separately.
    /// </summary>
    public virtual string TemplateFunctions
    {
      get { return FileReadHelper.GetFileContent(TemplateFunctionFileInfo); }
    }

    public override string GetTemplate(T condition,
      string header = null,
      string style = null,
      string lineBreak = null,
      string footer = null)
    {
      // Null when the body file is missing; C# concatenation then treats it as an empty string.
      var body = GetBody(condition);

      // Example: header "<html><head>", style "<style/>", body "X" and footer "</body></html>"
      // give "<html><head><style/></head><body>X</body></html>".
      return header + style + END_HEAD_START_BODY + body + footer;
    }
    #endregion
  }
}
