/*
 * Two Excel engines follow the same pattern. Initialize stores the document and controller and
 * registers a step count. Generate checks for interruption between stages, and on any error quits
 * the editor and rethrows. The XLS engine writes a skeleton, opens the blank workbook, indexes
 * cells and fills named cells from every element and attribute, recursing into child elements. The
 * XSLT engine saves the document as HTML and opens that file in Excel, deleting the temporary HTML
 * unless skeleton mode is on.
 */
using log4net;
using System;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class GenerationEngineExcelXls : GenerationEngineBase, IGenerationEngine
	{
		protected MSExcelEditor _veditor;

		public GenerationEngineExcelXls()
		{
			_veditor = new MSExcelEditor();
			_editor = _veditor;
		}

		public void Initialize(IDocument doc, IGenerationController controller)
		{
			_document = doc;
			_controller = controller;
            // One step per top-level element plus one for opening the workbook; child elements are
            // added later through UpdateProcess.
            _controller.RegisterProcess(_document.GetElements().Count + 1);
        }

		public void Generate()
		{
			Generate(String.Empty);
		}

		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}
	    
		public void Generate(String dstFileName, Boolean showDocument)
		{
			try
			{
				if(_IsInterrupted()) {return;}
				
				//XSLT can't save to *.XLS format for Excel -> using local 
				_document.WriteSkeleton(Document._GenTmpName("xls", "xls"));
				// The workbook is opened from the document's Blank, with the destination name
				// passed on for the later Save.
				_veditor.OpenXLS(_document.Blank, _document.Name, dstFileName);
				if(_IsInterrupted()) {return;}
				_veditor.IndexCells();
				if(_IsInterrupted()) {return;}
				_controller.DoStep();
				
				// THROW ALL VALUES
				_FillXLS();
				if(_IsInterrupted()) {return;}

				// The workbook is saved only when a destination file name was given.
				if (dstFileName != String.Empty) {_veditor.Save();}

                // Showing leaves Excel open for the user; otherwise Excel is closed.
                if (showDocument && !Config.TheInstance.SilenceMode) {_veditor.Show();}
				else {_veditor.Quit();}
			}
			catch 
			{
				_veditor.Quit();
				throw;
			}
		}

		#region Private: xls
		protected void _FillXLS()
		{
			foreach (IElement elem in _document.GetElements())
			{
                _ProcessElement(elem, string.Empty);
				if(_controller.IsInterrupted()) {return;}
			}
		}

		/// <summary>
		/// The cell name for an element is its prefix uppercased. An attribute's cell name is
		/// prefix, a dot and the attribute name, uppercased, e.g. prefix "Org" and attribute "Inn"
		/// give "ORG.INN". Element and attribute values must be non-null because of ToString.
		/// </summary>
		protected void _ProcessElement(IElement elem, string baseName)
		{
		    if(_controller.IsInterrupted()) {return;}
            string prefix= GetPrefix(elem, baseName);
            _veditor.SetCell(prefix.ToUpper(), elem.Value.ToString());
            foreach (IAttribute attr in elem.GetAttributes())
			{
			    string val = prefix + "." + attr.Name;
                _veditor.SetCell(val.ToUpper(), attr.Value.ToString());
			}
			_controller.DoStep();

			if (elem.HasChildElements())
			{
				// Children are added to the step total before the recursion because each child
				// calls DoStep.
				_controller.UpdateProcess(elem.GetChildElements().Count);

				foreach (Element child in elem.GetChildElements())
				{
					if(_controller.IsInterrupted()) {return;}
                    _ProcessElement(child, GetBaseName(elem, prefix));
				}
			}
		}
		#endregion	// Private: xls
	}

	public class GenerationEngineExcelXslt : GenerationEngineBase, IGenerationEngine
	{
		protected MSExcelEditor _veditor;

		public GenerationEngineExcelXslt()
		{
			_veditor = new MSExcelEditor();
			_editor = _veditor;
		}

		public void Initialize(IDocument doc, IGenerationController controller)
		{
			_document = doc;
			_controller= controller;
			// Two steps: one before and one after saving the HTML.
			_controller.RegisterProcess(2);
		}


		public void Generate()
		{
			Generate(String.Empty);
		}

		public void Generate(string dstFileName)
		{
			Generate(dstFileName, true);
		}


		public void Generate(String dstFileName, Boolean showDocument)
		{
			try
			{
				if (_IsInterrupted()) { return; }

				_controller.DoStep();
	
				string tmp_xhtm_file_name= ((Document)_document).SaveAsHtml();

				if (_IsInterrupted()) { return; }
				_controller.DoStep();

				// In silence mode the HTML is opened only to save it to the destination, and is never shown.
				if(!Config.TheInstance.SilenceMode || dstFileName != String.Empty)
				{
					// The document is shown only when the caller asks for it and silence mode is
					// off.
					_veditor.ShowDocument = showDocument && !Config.TheInstance.SilenceMode;
					_veditor.OpenHtml(tmp_xhtm_file_name, dstFileName, this._document.Name);
				}

				// Skeleton mode keeps the temporary HTML file on disk.
				if(!Config.TheInstance.SkeletonMode)
				{
					System.IO.File.Delete(tmp_xhtm_file_name);
				}
			}
			catch 
			{
				// _editor refers to the same editor instance as _veditor, set in the constructor.
				_editor.Quit();
				throw;
			}
		}
	}
}
