/*
 * Two Word engines mirror the Excel ones: Initialize registers steps, and Generate quits the
 * editor and rethrows on any error. The DOC engine opens the blank and form, indexes fields,
 * inserts tables built from the document's XML DOM, fills fields for elements and attributes, and
 * hides the fields before saving and then showing or quitting Word. The XSLT engine renders the
 * document to a temporary HTML file and opens it in Word, deleting the file unless skeleton mode
 * is on.
 */
using log4net;
using System;
using System.IO;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class GenerationEngineWordDoc : GenerationEngineBase, IGenerationEngine
	{
		protected MSWordEditor _veditor;

		public GenerationEngineWordDoc()
		{
			_veditor = new MSWordEditor();
			_editor = _veditor;
		}

		public void Initialize(IDocument doc, IGenerationController controller)
		{
			_document = doc;
			_controller= controller;
			// One step per top-level element plus one for opening; children add more through
			// UpdateProcess.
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
                if (_IsInterrupted()) { return; }
                //XSLT can't save to *.DOC format for Word -> using local 
                _document.WriteSkeleton(Document._GenTmpName("doc", "doc"));
                _veditor.OpenDoc(_document.Blank, _document.Form, _document.Name, dstFileName);
				if(_IsInterrupted()) {return;}
				_veditor.IndexFields();
				if(_IsInterrupted()) {return;}
				// This step counts the opening and field indexing.
				_controller.DoStep();

				// BUILD CALCULATED TABLES
				_veditor.InsertFiles(_document.ConvertToXmlDom());


				// THROW ALL VALUES
				_FillDoc();
				if(_IsInterrupted()) {return;}

				// Fields are hidden only after all values are filled in.
				_veditor.HideFields();

                if (dstFileName != String.Empty) { _veditor.Save(); }

				if (showDocument && !Config.TheInstance.SilenceMode) {_veditor.Show();}
				else {_veditor.Quit();}
			}
			catch 
			{
				_veditor.Quit();
				throw;
			}
		}

		#region Private: doc
		/// <summary>
		/// An element with children first fills a table named "FOREACH_" plus the uppercased
		/// element name, e.g. "Items" gives "FOREACH_ITEMS". It is then also passed to
		/// _ProcessElement, which sets fields for the element and its children.
		/// </summary>
		protected void _FillDoc()
		{
			foreach (IElement elem in _document.GetElements())
			{
				if (elem.HasChildElements())
				{
					if(_controller.IsInterrupted()) {return;}
					string tableName = "FOREACH_" + elem.Name.ToUpper();
					_veditor.FillSimpleTable(_controller, tableName, elem);
				}

				_ProcessElement(elem, String.Empty);
				if(_controller.IsInterrupted()) {return;}
			}
		}

		protected void _ProcessElement(IElement elem, string baseName)
		{
            if (_controller.IsInterrupted()) { return; }
            // Unlike the Excel engine, the step is counted before the fields are set.
            _controller.DoStep();

			string prefix = GetPrefix(elem, baseName);
			_veditor.SetField(prefix.ToUpper(), elem.Value.ToString());
            foreach (IAttribute attr in elem.GetAttributes())
			{
                string val= prefix + "." + attr.Name;
                // The attribute value is passed as an object, while the element value is passed as
                // its ToString text.
                _veditor.SetField(val.ToUpper(), attr.Value);
			}

			if (elem.HasChildElements())
			{
				// Adds the child count to the progress total before recursing, since each child
				// steps once.
				_controller.UpdateProcess(elem.GetChildElements().Count);

				foreach (Element child in elem.GetChildElements())
				{
					if(_controller.IsInterrupted()){return;}
                    _ProcessElement(child, GetBaseName(elem, prefix));
				}
			}
		}
		#endregion	// Private: doc
	}

	public class GenerationEngineWordXslt : GenerationEngineBase, IGenerationEngine
	{
		protected MSWordEditor _veditor;

		public GenerationEngineWordXslt()
		{
			_veditor = new MSWordEditor();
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

				string tmp_xhtm_file_name = ((Document)_document).SaveAsHtml();

				if (_IsInterrupted()) { return; }
				_controller.DoStep();

				// In silence mode with no destination, Word is not opened at all.
				if(!Config.TheInstance.SilenceMode || dstFileName != String.Empty)
				{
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
				_editor.Quit();
				throw;
			}
		}
	}
}
