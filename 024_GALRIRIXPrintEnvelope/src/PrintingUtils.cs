using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;
using System.Collections;

namespace GALRIRIX.PrintEnvelope
{
	internal sealed class PrintingUtils
	{
		/// <summary>
		/// Index values passed to GDI GetDeviceCaps.
		/// </summary>
		public enum GetDeviceCapsIndex
		{ 
			HORZRES = 0x8,		// Width, in pixels, of the screen 
			VERTRES = 0xA,		// Height, in raster lines, of the screen 
			HORZSIZE = 0x4,		// Width, in millimeters, of the screen 
			VERTSIZE = 0x6,		// Height, in millimeters, of the screen 
			LOGPIXELSX = 0x58,	// Number of pixels per logical inch along the screen width 
			LOGPIXELSY = 0x5A,	// Number of pixels per logical inch along the screen height 
			PHYSICALOFFSETX = 0x70,	// distance from the upper left corner of the physical page to the upper left corner of the printable area in device units
			PHYSICALOFFSETY = 0x71,	// distance from the upper left corner of the physical page to the upper left corner of the printable area in device units
			PHYSICALHEIGHT = 0x6F,	// physical height, in device units
			PHYSICALWIDTH = 0x6E, // physical width, in device units
			TECHNOLOGY = 0x2,// = DT_RASPRINTER
		}

		[DllImport("GDI32.DLL", EntryPoint="GetDeviceCaps")]
		public static extern int GetDeviceCaps(IntPtr hdc, int index);

		/// <summary>
		/// Получить отступ печати.
		/// </summary>
		/// <remarks>
		/// Это расстояние в дюймах от левого верхнего угла листа 
		/// до левого верхнего угла, внутри которого может производиться печать.
		/// </remarks>
		/// <param name="g">Контекст устройства печати.</param>
		/// <returns>Отступ печати</returns>
		public static PointF GetPrintingOffset(Graphics g)
		{
			// The HDC must be released before the Graphics is used again, so all queries are made
			// between GetHdc and ReleaseHdc.
			IntPtr hdc = g.GetHdc();
			int offsetXInPixels = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.PHYSICALOFFSETX);
			int offsetYInPixels = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.PHYSICALOFFSETY);
			int logPixelsInchX = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.LOGPIXELSX);
			int logPixelsInchY = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.LOGPIXELSY);
			g.ReleaseHdc(hdc);

			// Device units divided by dots per inch give inches, e.g. an offset of 50 at 600 dpi
			// is about 0.083 in.
			return new PointF(Convert.ToSingle(offsetXInPixels) / logPixelsInchX, Convert.ToSingle(offsetYInPixels) / logPixelsInchY);
		}

		/// <summary>
		/// Получить область печати.
		/// </summary>
		/// <remarks>
		/// Координаты верхнего левого угла и размер области печати в дюймах.
		/// </remarks>
		/// <param name="g">Контекст устройства печати.</param>
		/// <returns>Положение и размери области печати.</returns>
		public static RectangleF GetPrintableArea(Graphics g)
		{
			// GDI exists on Windows only; elsewhere (Mono) the page the graphics draws on is the printable area.
			if (Environment.OSVersion.Platform != PlatformID.Win32NT)
			{
				RectangleF page = g.VisibleClipBounds;
				PointF[] corners = { page.Location, new PointF(page.Right, page.Bottom) };
				g.TransformPoints(System.Drawing.Drawing2D.CoordinateSpace.Device, System.Drawing.Drawing2D.CoordinateSpace.Page, corners);
				return RectangleF.FromLTRB(corners[0].X / g.DpiX, corners[0].Y / g.DpiY, corners[1].X / g.DpiX, corners[1].Y / g.DpiY);
			}
			IntPtr hdc = g.GetHdc();
			int offsetXInPixels = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.PHYSICALOFFSETX);
			int offsetYInPixels = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.PHYSICALOFFSETY);
			int logPixelsInchX = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.LOGPIXELSX);
			int logPixelsInchY = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.LOGPIXELSY);
			int physicalWidth = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.HORZRES);
			int physicalHeight = PrintingUtils.GetDeviceCaps(hdc, (int) PrintingUtils.GetDeviceCapsIndex.VERTRES);
			g.ReleaseHdc(hdc);

			// Size is taken from HORZRES/VERTRES and converted to inches, e.g. 4800 px at 600 dpi
			// gives 8 in.
			RectangleF r = new RectangleF(
				Convert.ToSingle(offsetXInPixels) / logPixelsInchX,
				Convert.ToSingle(offsetYInPixels) / logPixelsInchY,
				Convert.ToSingle(physicalWidth) / logPixelsInchX,
				Convert.ToSingle(physicalHeight) / logPixelsInchY);

			return r;
		}

		/// <summary>
		/// Matches on width and height only, ignoring name and kind; the first match wins, and a
		/// null list gives null.
		/// </summary>
		public static PaperSize FindExactPaperSize(PaperSize paper, IEnumerable papers)
		{
			if (papers != null)
			{
				foreach(PaperSize ips in papers)
					if (PaperSizesAreTheSame(ips, paper))
						return ips;
			}
			return null;
		}

		public static bool PaperSizesAreTheSame(PaperSize ps1, PaperSize ps2)
		{
			return (ps1.Width == ps2.Width) && (ps1.Height == ps2.Height);
		}

		public static PaperSize FindNearPaperSize(PaperSize paper, IEnumerable papers)
		{
			if (papers != null)
			{
				foreach(PaperSize ips in papers)
					if (PaperSizesAreNearTheSame(ips, paper))
						return ips;
			}
			return null;
		}

		/// <summary>
		/// Tolerance is in PaperSize units (hundredths of an inch), so sizes differing by 0.01 in
		/// on each side still match.
		/// </summary>
		const int near = 1;
		public static bool PaperSizesAreNearTheSame(PaperSize ps1, PaperSize ps2)
		{
			return 
				Math.Abs(ps1.Width - ps2.Width) <= near &&
				Math.Abs(ps1.Height - ps2.Height) <= near;
		}

		public static PaperSize FindExactPaperKind(PaperKind kind, IEnumerable papers)
		{
			// papers must not be null here, unlike the other finders; enumerating null throws.
			foreach(PaperSize ips in papers)
				if (ips.Kind == kind)
					return ips;

			return null;
		}

		public static bool IsRealPrinter(PrintPageEventArgs ev)
		{
			// True only when the visible clip is narrower than the page bounds.
			return ev.PageBounds.Width > ev.Graphics.VisibleClipBounds.Width;
		}
	}
}
