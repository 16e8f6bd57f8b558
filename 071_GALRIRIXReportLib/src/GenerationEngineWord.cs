using System;
using System.IO;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Word document generation engine
	/// Saves the document as html and opens it in word.
	/// </summary>
	public class GenerationEngineWordXslt: GenerationEngineBase, IGenerationEngine
	{
		/// <summary>
		/// Worker object
		/// </summary>
		protected MSWordEditor _veditor;
		/// <summary>
		/// Default constructor initializes _veditor.
		/// </summary>
		public GenerationEngineWordXslt()
		{
			_veditor = new MSWordEditor();
			_editor = _veditor;
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// Registers with controller with 2 steps
		/// </summary>
		public void Initialize(IDocument doc, IGenerationController controller)
		{
			_document = doc;
			_controller = controller;
			// Two steps, matching the two DoStep calls in Generate.
			_controller.RegisterProcess(2);
		}
		/// <summary>
		/// Calls Generate(string.Empty, true)
		/// </summary>
		public void Generate()
		{
			Generate(string.Empty);
		}
		/// <summary>
		/// Calls Generate(dstFileName, true)
		/// </summary>
		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}
		/// <summary>
		/// Saves document contents to a temporary html file.
		/// Opens saved html in the editor.
		/// </summary>
		public void Generate(string dstFileName, bool showDocument)
		{
			try
			{
				// Each early return relies on _IsInterrupted having already quit Word.
				if (_IsInterrupted()) return;
				_controller.DoStep();
				string tmpfile = ((Document) _document).SaveAsHtml();
				if (_IsInterrupted()) return;
				_controller.DoStep();
				if (!Config.TheInstance.SilenceMode)
				{
					_veditor.ShowDocument = showDocument;
					_veditor.OpenHtml(tmpfile, dstFileName, _document.Name);
				}
				// Skeleton mode keeps the temporary HTML file for inspection.
				if (!Config.TheInstance.SkeletonMode) File.Delete(tmpfile);
			}
			catch
			{
				_editor.Quit();
				throw;
			}
		}
	}
	/// <summary>
	/// Word document generation engine
	/// Produces .doc files by filling fields of a blank document
	/// </summary>
	public class GenerationEngineWordDoc: GenerationEngineBase, IGenerationEngine
	{
		/// <summary>
		/// Worker object
		/// </summary>
		protected MSWordEditor _veditor;
		/// <summary>
		/// Default constructor initializes _veditor.
		/// </summary>
		public GenerationEngineWordDoc()
		{
			_veditor = new MSWordEditor();
			_editor = _veditor;
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// Registers with controller with n+1 steps, where n in number of elements
		/// </summary>
		public void Initialize(IDocument doc, IGenerationController controller)
		{
			_document = doc;
			_controller = controller;
			// One step per top-level element plus one for opening the document; nested elements
			// add theirs through UpdateProcess.
			_controller.RegisterProcess(_document.GetElements().Count + 1);
		}
		/// <summary>
		/// Calls Generate(string.Empty, true)
		/// </summary>
		public void Generate()
		{
			Generate(string.Empty);
		}
		/// <summary>
		/// Calls Generate(dstFileName, true)
		/// </summary> 
		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}
		/// <summary>
		/// Open document
		/// Replace file fields with appropriate xml files
		/// Hide all field packets
		/// conditionally Save and Close document
		/// </summary> 
		public void Generate(string dstFileName, bool showDocument)
		{
			try
			{
				if (_IsInterrupted()) return;
				_document.WriteSkeleton(Document._GenTmpName("doc","doc"));
				// Unlike the Excel engine, opening takes both the Blank and the Form of the
				// document.
				_veditor.OpenDoc(_document.Blank, _document.Form, _document.Name, dstFileName);
				if (_IsInterrupted()) return;
				_veditor.IndexFields();
				if (_IsInterrupted()) return;
				_controller.DoStep();
				// Files from the model's XML DOM are inserted before fields are filled, and fields
				// are hidden only after filling, before the save.
				_veditor.InsertFiles(_document.ConvertToXmlDom());
				_FillDoc();
				if (_IsInterrupted()) return;
				_veditor.HideFields();
				if (dstFileName != string.Empty) _veditor.Save();
				if (showDocument && !Config.TheInstance.SilenceMode) _veditor.Show();
				else _veditor.Quit();
			}
			catch
			{
				_veditor.Quit();
				throw;
			}
		}
		/// <summary>
		/// Iterate through all model elements
		/// Processes "FOREACH_*" elements.
		/// </summary>
		protected void _FillDoc()
		{
			foreach (IElement elem in _document.GetElements())
			{
				if (elem.HasChildElements())
				{
					if (_controller.IsInterrupted()) return;
					// An element with children also fills a table keyed by its name, e.g. "items"
					// gives "FOREACH_ITEMS", before its own fields are set.
					string key = "FOREACH_" + elem.Name.ToUpper();
					_veditor.FillSimpleTable(_controller, key, elem);
				}
				_ProcessElement(elem, string.Empty);
				if (_controller.IsInterrupted()) return;
			}
		}
		/// <summary>
		/// Recursively iterates element list, repeat until all elements processed;
		/// Updates document fields and controller progress status.
		/// </summary>
		protected void _ProcessElement(IElement elem, string baseName)
		{
			if (_controller.IsInterrupted()) return;
			// The step is counted before the fields are set; the Excel engine counts it after.
			_controller.DoStep();
			string prefix = GetPrefix(elem, baseName);
			_veditor.SetField(prefix.ToUpper(), elem.Value.ToString());
			foreach (IAttribute attr in elem.GetAttributes())
			{
				string key = prefix + "." + attr.Name;
				_veditor.SetField(key.ToUpper(), attr.Value.ToString());
			}
			if (elem.HasChildElements())
			{
				_controller.UpdateProcess(elem.GetChildElements().Count);
				foreach (Element e in elem.GetChildElements())
				{
					if (_controller.IsInterrupted()) return;
					_ProcessElement(e, GetBaseName(elem, prefix));
				}
			}
		}
	}
}
