/*
 * Common base for HTML template providers. Subclasses supply Header, Style, the full GetTemplate
 * overload and GetContentTemplatePath. The base resolves the body file from that path, checks it
 * exists, reads it through FileReadHelper's cache, and fixes the line break and footer markup. The
 * parameterless GetTemplate passes the current property values to the subclass overload.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Utils;
using log4net;
using System;
using System.IO;

namespace GARTARO.Documents.Implement.Html.Base
{
  internal abstract class HtmlTemplateProviderBase<T> : IHtmlTemplateProvider<T>
  {
    protected readonly ILog Log;

    /// <summary>
    /// The root template folder; the constructor ensures it exists.
    /// </summary>
    protected readonly DirectoryInfo HtmlTemplateDirectory;

    public abstract string Header { get; }

    public abstract string Style { get; }
    public abstract string GetTemplate(T condition, string header = null, string style = null, string lineBreak = null, string footer = null);
    /// <summary>
    /// The only place a condition becomes a file path; GetBody and IsAvailable both rely on it.
    /// </summary>
    protected abstract string GetContentTemplatePath(T condition);

    #region Cntors

    protected HtmlTemplateProviderBase(string templateDirectoryPath)
    {
      HtmlTemplateDirectory = new DirectoryInfo(templateDirectoryPath);

      if (!HtmlTemplateDirectory.Exists)
        throw new DirectoryNotFoundException();


      // GetType() is the concrete subclass, so log entries carry that subclass's name.
      Log = LogManager.GetLogger(GetType());
    }
    #endregion

    #region IHtmlTemplateProvider
    public virtual string LineBreak
    {
      // Word-specific markup that forces a section and page break when the HTML opens in Word.
      get { return "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>"; }
    }

    public virtual string Footer
    {
      get { return "</body></html>"; }
    }

    /// <summary>
    /// Header and Style are evaluated on each call, so each file goes through the cache lookup
    /// every time.
    /// </summary>
    public string GetTemplate(T condition)
    {
      return GetTemplate(condition, Header, Style, LineBreak, Footer);
    }

    public string GetBody(T condition)
    {
      var path = this.GetContentTemplatePath(condition);

      // A missing body file yields null rather than an exception, so callers must handle null.
      if (!IsAvailable(condition))
        return null;

      try
      {
        // Any read failure, including the file vanishing after the check, is rethrown as a generic
        // Exception with the cause inside.
        return FileReadHelper.GetFileContent(GetContentTemplatePath(condition));
      }
      catch (Exception ex)
      {
        throw new Exception("Произошла непредвиденная ошибка при чтении контента шаблона", ex);
      }
    }

    /// <summary>
    /// FileExists answers true for a cached path even if the file is gone, until the cache entry
    /// expires.
    /// </summary>
    public bool IsAvailable(T condition)
    {
      return FileReadHelper.FileExists(GetContentTemplatePath(condition));
    }
    #endregion


  }
}
