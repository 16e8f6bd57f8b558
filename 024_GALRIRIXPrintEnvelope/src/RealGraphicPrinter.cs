/*
 * Prints through a GraphicsPrinterOutput and GraphicsPrinterParams registered with the
 * PrinterComposition base. When logging is enabled, the parameters are read through a
 * PrinterParamsSniffer and a PrinterOutLogger is added to outputs. SaveLog can then dump the
 * recorded parameters followed by the text of the drawing calls. SetGraphics must be called for
 * each Graphics before printing.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Printing;
using log4net;
using System.Reflection;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// <see cref="IPrinter">Графический принтер</see>.
	/// </summary>
	public class RealGraphicPrinter: PrinterComposition, IPrinter
	{
		
		/// <summary>
		/// Параметры принтера.
		/// </summary>
		public IPrinterParams printerParams;

		// def params
		public GraphicsPrinterParams PrinterParams = new GraphicsPrinterParams();

		// log print

		public PrinterParamsSniffer Sniffer;

		/// <summary>
		/// Turns logging on whatever the log level. It is checked in the constructor, so setting it
		/// later only matters once SaveLog calls InitSniffer.
		/// </summary>
		public static bool Debug = false;

		public static bool PrintLogIsEnabled
		{
			get{ return log.IsDebugEnabled || Debug; }
		}

		// def output

		/// <summary>
		/// Выходной поток для печати.
		/// </summary>
		public GraphicsPrinterOutput PrinterOutput = new GraphicsPrinterOutput();
		public PrinterOutLogger PrinterLogger = new PrinterOutLogger();

		/// <summary>
		/// Clearing the sniffer makes the saved parameters describe only queries made against the
		/// new Graphics.
		/// </summary>
		public void SetGraphics(Graphics g)
		{
			PrinterOutput.SetGraphics(g);
			PrinterParams.SetGraphics(g);
			if (Sniffer != null)
			{
				Sniffer.Clear();
			}
			
		}

		public RealGraphicPrinter()
		{
			// инитим параметры и выходной поток
			if (!PrintLogIsEnabled)
			{
				// Without logging, the plain parameters are used directly and no logger output is
				// registered.
				printerParams = PrinterParams;
			}
			else
				InitSniffer();

			// The sniffer has to exist before this call so that it, rather than the plain
			// parameters, is the object registered.
			SetParams(printerParams);

			outputs.Add(PrinterOutput);
		}

		void InitSniffer()
		{
			// Creates at most one sniffer and one logger output, however often it is called.
			if (Sniffer != null)
				return;

			if (!PrintLogIsEnabled)
				return;

			Sniffer = new PrinterParamsSniffer(PrinterParams);
			printerParams = Sniffer;

			outputs.Add(PrinterLogger);
		}

		/// <summary>
		/// Сохранить лог.
		/// </summary>
		/// <param name="writer">Куда.</param>
		public void SaveLog(TextWriter writer)
		{
			InitSniffer();

			// Сохранить формат принтера.
			writer.WriteLine("------------- Параметры принтера:");
			// Parameters are written first and drawing output second, each under its own dashed
			// heading.
			Sniffer.SaveToText(writer);

			// Сохранить вывод.
			writer.WriteLine("------------- Вывод на принтер:");
			PrinterLogger.SaveLog(writer);
		}

		public void SaveLog()
		{
			InitSniffer();

			Uri uri = new Uri(Assembly.GetExecutingAssembly().CodeBase);
			string path = uri.LocalPath;

			// Writes next to the assembly as "<assembly path>.pp.txt"; the logger adds a ".po.txt"
			// file beside it.
			Sniffer.SaveToFile(path + ".pp.txt");

			PrinterLogger.SaveLog();
		}
	}
}
