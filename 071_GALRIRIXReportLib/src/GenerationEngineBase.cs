using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Base class for all generator engines
	/// </summary>
	public abstract class GenerationEngineBase
	{
		/// <summary>
		/// Document editor instance, must be set in subclass initializers
		/// </summary>
		protected IDocumentEditor _editor;
		/// <summary>
		/// Document reference
		/// </summary>
		protected IDocument _document;
		/// <summary>
		/// Progress indicator controller reference
		/// </summary>
		protected IGenerationController _controller;
		/// <summary>
		/// Check to see if document generation were
		/// interrupted by main progress indicator.
		/// </summary>
		protected bool _IsInterrupted()
		{
			// The editor is quit on interruption, so callers only need to return.
			if (_controller.IsInterrupted())
			{
				_editor.Quit();
				return true;
			}
			return false;
		}
		/// <summary>
		/// Returns prefixed string from elem.
		/// result like "AppPrefix.baseName.elem.Name"
		/// </summary>
		protected string GetPrefix(IElement elem, string baseName)
		{
			// AppPrefix "APP", baseName "ORDER", name "ITEM" give "APP.ORDER.ITEM"; an empty part
			// is skipped together with its dot.
			string result = "";
			if (Config.TheInstance.AppPrefix != string.Empty)
			{
				result += Config.TheInstance.AppPrefix + ".";
			}
			if (baseName != string.Empty)
			{
				result += baseName + ".";
			}
			result += elem.Name;
			return result;
		}
		/// <summary>
		/// Retrieve element basename from prefixed name
		/// </summary>
		protected string GetBaseName(IElement elem, string prefix)
		{
			// "APP.ORDER.ITEM" gives "ORDER.ITEM". If the prefix does not start with AppPrefix
			// plus a dot, only elem.Name is returned. When AppPrefix is empty the whole prefix is returned.
			string result = elem.Name;
			string pfx = Config.TheInstance.AppPrefix + ".";
			if (Config.TheInstance.AppPrefix == string.Empty)
			{
				result = prefix;
			}
			else if (prefix.StartsWith(pfx))
			{
				result = prefix.Substring(pfx.Length, prefix.Length - pfx.Length);
			}
			return result;
		}
	}
}
