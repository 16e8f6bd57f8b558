/*
 * Wraps another IPrinterParams and passes each property read and measurement through to it. Each
 * answer is also copied into the fields inherited from ConstPrinterParams, so SaveToText or
 * SaveToFile can later write out exactly what was queried. Measurements are recorded per font, in
 * a FontMetrics entry created on first use. Values never requested keep whatever the inherited
 * fields already held.
 */
using System.Drawing;
using System.Collections;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Сниффер параметров принтера.
	/// </summary>
	/// <remarks>
	/// Перехватывает запросы на параметры принтера, позволяя внешним обработчикам 
	/// сохранять информацию о запросах.
	/// </remarks>
	public class PrinterParamsSniffer: ConstPrinterParams
	{
		IPrinterParams original;
		public PrinterParamsSniffer(IPrinterParams o)
		{
			original = o;
		}

		public override bool IsRealPrinter
		{
			get
			{
				bool irp = original.IsRealPrinter;
				_IsRealPrinter = irp;
				return irp;
			}
		}

		public override IEnumerable PaperSizes
		{
			get
			{
				IEnumerable ps = original.PaperSizes;

				// устанавливаем
				_PaperSizes.Clear();
				// A null list from the wrapped object leaves the recorded list empty, and null is
				// still returned to the caller.
				if (ps != null)
				{
					foreach(PaperSize p in ps)
						_PaperSizes.Add(p);
				}

				// The caller gets the wrapped object's enumerable, not the recorded copy.
				return ps;
			}
		}

		public override PaperSize PaperSize
		{
			get
			{
				PaperSize ps = original.PaperSize;
				_PaperSize = ps;
				return ps;
			}
		}

		public override RectangleF PrintableArea
		{
			get
			{
				RectangleF pa = original.PrintableArea;
				_PrintableArea = pa;
				return pa;
			}
		}

		/// <summary>
		/// Matching goes through FontMetrics.FontsAreTheSame, so repeated queries with equal fonts
		/// share one entry instead of piling up duplicates.
		/// </summary>
		internal FontMetrics FindOrCreateFontMetrics(Font font)
		{
			FontMetrics fm = FindFontMetrics(font);
			if (fm == null)
			{
				fm = new FontMetrics(font);
				FontsMetrics.Add(fm);
			}

			return fm;
		}

		public override SizeF MeasureString(string text, Font font)
		{
			SizeF s = original.MeasureString(text, font);

			FontMetrics fm = FindOrCreateFontMetrics(font);
			// The size is keyed by text, so a later measurement of the same string with the same
			// font overwrites the earlier one.
			fm.StringSizes[text] = s;
			
			return s;
		}

		public override float GetHeight(Font font)
		{
			float h = original.GetHeight(font);
			FontMetrics fm = FindOrCreateFontMetrics(font);
			fm.Height = h;
			
			return h;
		}
	}
}
