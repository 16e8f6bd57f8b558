using System;
using System.IO;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Excel SpreadSheet generation engine
	/// Saves the document as html and opens it in excel.
	/// </summary>
	public class GenerationEngineExcelXslt: GenerationEngineBase, IGenerationEngine
	{
		/// <summary>
		/// Worker object for accessing excel documents
		/// </summary>
		protected MSExcelEditor _veditor;
		/// <summary>
		/// Default constructor initializes veditor object
		/// </summary>
		public GenerationEngineExcelXslt()
		{
			_veditor = new MSExcelEditor();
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
			// Two steps, matching the two DoStep calls in Generate: one before saving the HTML,
			// one before opening it.
			_controller.RegisterProcess(2);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate()
		{
			Generate(string.Empty);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate(string dstFileName, bool showDocument)
		{
			try
			{
				// _IsInterrupted quits the editor before returning true, so each early return
				// leaves no Excel instance running.
				if (_IsInterrupted()) return;
				_controller.DoStep();
				string tmpfile = ((Document) _document).SaveAsHtml();
				if (_IsInterrupted()) return;
				_controller.DoStep();
				// In silence mode the HTML file is still produced but never opened.
				if (!Config.TheInstance.SilenceMode)
				{
					_veditor.ShowDocument = showDocument;
					_veditor.OpenHtml(tmpfile, dstFileName, _document.Name);
				}
				// Skeleton mode keeps the temporary HTML on disk instead of deleting it.
				if (!Config.TheInstance.SkeletonMode) File.Delete(tmpfile);
			}
			catch
			{
				// Excel is quit before rethrowing; the controller's thread stores the exception
				// and rethrows it on the calling thread.
				_editor.Quit();
				throw;
			}
		}
	}
	/// <summary>
	/// Excel SpreadSheet generation engine
	/// Produces .xls files by filling named cells of a blank workbook.
	/// </summary>
	public class GenerationEngineExcelXls: GenerationEngineBase, IGenerationEngine
	{
		/// <summary>
		/// Worker object for accessing excel documents
		/// </summary>
		protected MSExcelEditor _veditor;
		/// <summary>
		/// Default constructor initializes veditor object
		/// </summary>
		public GenerationEngineExcelXls()
		{
			_veditor = new MSExcelEditor();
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
			// One step per top-level element plus one for opening the workbook. Child elements add
			// their own steps later through UpdateProcess.
			_controller.RegisterProcess(_document.GetElements().Count + 1);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate()
		{
			Generate(string.Empty);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}
		/// <summary>
		/// IDocumentEditor implemenation
		/// </summary>
		public void Generate(string dstFileName, bool showDocument)
		{
			try
			{
				if (_IsInterrupted()) return;
				// The skeleton goes to a fresh temporary .xls name, while the workbook itself is
				// opened from the Blank template.
				_document.WriteSkeleton(Document._GenTmpName("xls", "xls"));
				_veditor.OpenXLS(_document.Blank, _document.Name, dstFileName);
				if (_IsInterrupted()) return;
				// Cells are indexed once here, before any SetCell call in _FillXLS.
				_veditor.IndexCells();
				if (_IsInterrupted()) return;
				_controller.DoStep();
				_FillXLS();
				if (_IsInterrupted()) return;
				// With no destination file name the workbook is left unsaved.
				if (dstFileName != string.Empty) _veditor.Save();
				// When the workbook is not shown, Excel is quit so no hidden instance stays
				// behind.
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
		/// Iterate model, set named cells.
		/// </summary>
		protected void _FillXLS()
		{
			foreach (IElement elem in _document.GetElements())
			{
				_ProcessElement(elem, string.Empty);
				if (_controller.IsInterrupted()) return;
			}
		}
		/// <summary>
		/// Recursively iterates element list, repeat until all elements processed;
		/// Updates cell contents and controller progress status.
		/// </summary>
		protected void _ProcessElement(IElement elem, string baseName)
		{
			if (_controller.IsInterrupted()) return;
			string prefix = GetPrefix(elem, baseName);
			// Keys are upper-cased: element prefix "APP.order" gives "APP.ORDER", and its
			// attribute "date" gives "APP.ORDER.DATE".
			_veditor.SetCell(prefix.ToUpper(), elem.Value.ToString());
			foreach (IAttribute attr in elem.GetAttributes())
			{
				string key = prefix + "." + attr.Name;
				_veditor.SetCell(key.ToUpper(), attr.Value.ToString());
			}
			// The step is counted after the cells are set; the Word engine counts it before.
			_controller.DoStep();
			if (elem.HasChildElements())
			{
				// Child steps are added to the total before the children run, so the progress
				// maximum grows as nesting is reached.
				_controller.UpdateProcess(elem.GetChildElements().Count);
				foreach (Element e in elem.GetChildElements())
				{
					if (_controller.IsInterrupted()) return;
					// GetBaseName strips AppPrefix, so GetPrefix does not add it twice for the
					// child.
					_ProcessElement(e, GetBaseName(elem, prefix));
				}
			}
		}
	}
}
