namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// A printer as the drawing code sees it: its parameters (paper, printable area, text
	/// measuring) and its output (transforms, drawing calls). PrinterComposition and
	/// RealGraphicPrinter implement it.
	/// </summary>
	public interface IPrinter : IPrinterParams, IPrinterOutput
	{
	}
}
