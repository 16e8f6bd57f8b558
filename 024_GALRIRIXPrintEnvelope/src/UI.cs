/*
 * Opens a modal print preview for envelope or notification data, with static entry points that all
 * funnel into the seven-argument ShowPrintPreview. That method loads blanks, image path and wrap
 * types into the shared CustomBlank.Manager singleton. It then repairs the selected envelope size
 * and blank index in the Settings singleton, sizes a PrintDocument page for that envelope and
 * binds a print manager to it. Finally it shows FormPrintPreview and saves settings once the
 * dialog closes. The static flags PrintNotification and DataChange change every later call: the
 * first picks notification or envelope specs and defaults, the second can lock editing in the
 * preview.
 */
using System;
using System.Collections;
using System.Drawing.Printing;
using System.Windows.Forms;
using log4net;
namespace GALRIRIX.PrintEnvelope
{
	public sealed class UI
	{
		static readonly ILog log = LogManager.GetLogger(typeof(UI));
		
		/// <summary>
		/// Read by every later preview; when false, the preview's data editing is disabled.
		/// </summary>
		public static bool DataChange = true;
		/// <summary>
		/// Switches between notification and envelope spec lists, defaults and blank-type checks.
		/// </summary>
		public static bool PrintNotification = false;
		/// <summary>
		/// Only the overload taking a version writes this, so a value set by an earlier call is
		/// reused by later calls that pass none.
		/// </summary>
		public static string versionPEP = string.Empty;

		

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr)
		{
			ShowPrintPreview(owner, dataarr, false);
		}

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX)
		{
			
			// Supplies no extra blanks, an empty image path and word wrapping for both address and
			// body.
			ShowPrintPreview(owner, dataarr,textGALRIRIX, null, string.Empty, CustomBlank.WrapType.Word, CustomBlank.WrapType.Word);
		}
		/// <summary>
		/// True when the size and index pair matches a standard spec for the current mode.
		/// Otherwise a CustomBlank size counts only if the index is within Blanks and, in
		/// notification mode, the blank is of Notify type. An index of -1 or of Blanks.Length fails
		/// the bounds check and gives false.
		/// </summary>
		internal static bool ValidSelectedEnvelope()
		{
			Settings settings = Settings.GetInstance();
			CustomBlank.Manager manager = CustomBlank.Manager.Instance;
			IList specs = PrintNotification ? settings.StandardNotifyBlankSpecs : settings.StandardEnvelopeBlankSpecs;
			// search for Std blanks
			foreach (EnvelopeSpec spec in specs)
			{
				if (spec.Type == settings.AEnvelopeSize && spec.iCustomBlank == manager.CurrentIndex)
					return true;
			}
			
			if (settings.AEnvelopeSize == EnvelopeSize.CustomBlank)
			{
				bool checkBounds = 0 <= manager.CurrentIndex && manager.CurrentIndex < manager.Blanks.Length;
				if (checkBounds)
				{
					ICustomBlank blank =manager.Blanks[manager.CurrentIndex];
					return !PrintNotification || blank.TypeBlank.Equals(ETypeBlank.Notify);
				}
			}
			return false;
		}
		
		/// <summary>
		/// With an empty spec list the selection is left as it was, even if still invalid.
		/// </summary>
		internal static void SetAnySelectedEnvelope()
		{
			Settings settings = Settings.GetInstance();
			CustomBlank.Manager manager = CustomBlank.Manager.Instance;
			
			IList specs = PrintNotification ? settings.StandardNotifyBlankSpecs : settings.StandardEnvelopeBlankSpecs;
			// search for any Stds
			if (specs.Count == 0)
				return;
			EnvelopeSpec spec = (EnvelopeSpec)specs[0];
			settings.AEnvelopeSize = spec.Type;
			manager.CurrentIndex = spec.iCustomBlank;
		}
		internal static void FixSettingsManagerSelectedEnvelope()
		{
			Settings settings = Settings.GetInstance();
			CustomBlank.Manager manager = CustomBlank.Manager.Instance;
			
			if (PrintNotification)
			{
				settings.AEnvelopeSize = settings.ADefaultForm119Size;
				manager.CurrentIndex   = settings.ACustomBlankNotificationIndex;
			}
			else
			{
				settings.AEnvelopeSize = settings.ADefaultEnvelopeSize;
				manager.CurrentIndex   = settings.ACustomBlankIndex;
			}
			
			// An invalid selection is replaced here with the first standard entry for the current
			// mode; a valid size and index loaded above stay in place.
			if (!ValidSelectedEnvelope())
				SetAnySelectedEnvelope();
			// A null Blanks array is counted as zero blanks.
			settings.ACountBlank = manager.Blanks == null ? 0 : manager.Blanks.Length;
			Settings.DefaultEnvOffset(settings, settings.AEnvelopeSize);
			log.DebugFormat("settings.AEnvelopeSize={0}", settings.AEnvelopeSize);
			log.DebugFormat("manager.CurrentIndex={0}", manager.CurrentIndex);
			log.DebugFormat("blanks.Length={0}", manager.Blanks == null ? "null" : manager.Blanks.Length.ToString());
			log.DebugFormat("settings.ACountBlank={0}", settings.ACountBlank);
		}


		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX,
			string version, ICustomBlank[] blanks, string sourceImgPath,
			CustomBlank.WrapType wrapTypeAddress,
			CustomBlank.WrapType wtype)
		{
			versionPEP = version;
			ShowPrintPreview(owner, dataarr, textGALRIRIX, blanks,  sourceImgPath,
							 wrapTypeAddress,
							 wtype);
		}

		public static void ShowPrintPreview(IWin32Window owner, Data[] dataarr, bool textGALRIRIX
			,ICustomBlank[] blanks, string sourceImgPath
			, CustomBlank.WrapType wrapTypeAddress
			, CustomBlank.WrapType wtype
			)
		{
			Settings settings = Settings.GetInstance();
			CustomBlank.Manager manager = CustomBlank.Manager.Instance;
			manager.ImgPath = sourceImgPath;			
			// Blanks must be filled before the next call, because validating the selection reads
			// manager.Blanks.
			manager.Blanks  = CustomBlank.Manager.MergeCustomBlank(manager.InternalContainerBlanks, blanks);

			manager.WrapType= wtype;
			manager.WrapTypeAddress = wrapTypeAddress;
			
			// Runs before the page settings are built so they use the corrected envelope size.
			FixSettingsManagerSelectedEnvelope();
			
			// create a print document
			using (PrintDocument pd = new PrintDocument())
			{
				// initialize the page settings for the selected envelope

				SetEnvelopePageSettings(pd.DefaultPageSettings, settings.AEnvelopeSize, settings.ATranspose);
			
				RealGraphicPrinter real_printer = new RealGraphicPrinter();
				RealPrinter_PrintEnvelopeManager pvm = new
					RealPrinter_PrintEnvelopeManager(real_printer, dataarr, textGALRIRIX,versionPEP);
			
				pvm.BindPrinterDoc(pd);
				// Runs after the print manager is bound and before the preview receives the same
				// array.
				Data.FixNotifyParams(dataarr);
				FormPrintPreview preview = new FormPrintPreview();
				preview.print_manager = pvm;
				preview.Document = pd;
				preview.DataArr = dataarr;
				if(!DataChange) preview.DisableDataChange();
				// Blocks until the user closes the preview; settings are saved only afterwards,
				// once the document is disposed.
				preview.ShowDialog();
				pvm = null;
			}
			settings.SaveSettings();
		}

		public static void ShowPrintPreview(IWin32Window owner, Data envelopeData)
		{
			Data[] dataarr = new Data[1];
			dataarr[0] =  envelopeData;
			ShowPrintPreview(owner, dataarr,false);
		}

		public static void ShowPrintPreviewWithRITtext(IWin32Window owner, Data[] dataarr)
		{
			ShowPrintPreview(owner, dataarr, true);
		}

		public static void ShowPrintPreviewWithRITtext(IWin32Window owner, Data envelopeData)
		{
			Data[] dataarr = new Data[1];
			dataarr[0] =  envelopeData;
			ShowPrintPreview(owner, dataarr ,true);
	
		}
		
		
		public static void ShowPrintPreviewWithSampleData()
		{
			Settings settings = Settings.GetInstance();
			ShowPrintPreview(null, settings.CreateEnvelopeData());
		}

		public static void ShowPrintPreviewWithRITtextAndSampleData()
		{
			Settings settings = Settings.GetInstance();
			ShowPrintPreview(null, new Data[1]{settings.CreateEnvelopeData()}, true);
		}
		
		
		public static void SetEnvelopePageSettings(PageSettings real_settings, EnvelopeSize envelope, bool transpose)
		{
			
			// Transpose false gives landscape and transpose true gives portrait.
			real_settings.Landscape = !transpose;
			// For EnvelopeNone only orientation changes and the printer's current paper size
			// stays.
			if (envelope != EnvelopeSize.EnvelopeNone)
			{
				// Set sizes of print area
				EnvelopeMetrics metrics = Factory.Metrics(envelope);
				PaperSize ps =
					 FormPrintPreview.FixPaperSize(metrics, real_settings.PrinterSettings.PaperSizes);
				real_settings.PaperSize = ps;
			}
		}
	}
}
