/*
 * Lays out and draws postal envelopes, parcel labels and delivery-notice forms in millimetre
 * coordinates on an IPrinter surface. The static constructor fills one EnvelopeMetrics entry per
 * supported size. The calls run in a fixed order. Begin_Print creates the shared pens and brush.
 * Each public Print_Page call then picks the data record, works out the printable-area offset,
 * transforms the surface to place the envelope, and draws frames, addresses, index digits and
 * form-specific parts. End_Print disposes the drawing objects. When several envelopes share a
 * sheet, a loop places tiles one after another. CanPrintEnv decides where the next tile goes and
 * whether it still fits. Page counters, the current record and the per-page fonts are instance
 * state shared by all these steps.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Reflection;
using System.Drawing.Printing;
using System.Diagnostics;
using log4net;
using log4net.Config;


namespace GALRIRIX.PrintEnvelope {
    public partial class PrintEnvelopeManager {
        /// <summary>
        /// Font family for the printed captions and form text. CreateFonts uses it in italic for
        /// m_FontArea and m_FontSub, and several form-drawing methods build their own regular or
        /// bold fonts from it.
        /// </summary>
        private const string _FontFamilyArea = "Times New Roman";
        /// <summary>
        /// CalcWrap may break a line right after any of these characters.
        /// </summary>
        private const string EndChars = "_-/\\.,;:|?!])}>";
        /// <summary>
        /// CalcWrap may break a line right before any of these characters, space included, so a
        /// space stays at the start of the next piece and callers Trim it off.
        /// </summary>
        private const string BeginChars = "[({< ";
        /// <summary>
        /// Used in two ways. CalcWrap tests single characters against it, so either '\r' or '\n'
        /// counts. String.Replace calls use it as a whole string, so only the two-character pair
        /// "\r\n" is turned into a space.
        /// </summary>
        private const string Separators = "\r\n";

        /// <summary>
        /// Set from the constructor's flag. When true, DrawExtraItems calls DrawRussianITText to
        /// add the small "printed in the program" text block near the origin.
        /// </summary>
        private bool GALRIRIXText;

        /// <summary>
        /// All records handed to the constructor. The array is kept by reference, and
        /// NextPage_GetData picks m_Data from it by page and tile position.
        /// </summary>
        protected Data[] m_DataArr;
        /// <summary>
        /// Record being drawn right now. Every address, name and index the drawing methods print
        /// comes from here, so NextPage_GetData must run before any of them.
        /// </summary>
        protected Data m_Data;
        protected bool m_PrintReversed;

        /// <summary>
        /// True when output goes to a physical printer, either because Settings says so or because
        /// the printer object reports it. When false, the output is treated as a preview: grey
        /// backdrops and printable-area marks are drawn, and frames are drawn whatever ADrawFrames
        /// says.
        /// </summary>
        private bool m_okRealPrinter;
        /// <summary>
        /// True for Form119 variants and for custom blanks that are a letter or a notify. It makes
        /// the destination block print the sender's fields, hides the stamp-place caption and the
        /// sender block, and turns on the form-specific detail drawing.
        /// </summary>
        private bool m_okEnvelopeOrF119;
        /// <summary>
        /// Offset in millimetres set by CalculateOffset. It starts from the printable-area origin
        /// (for a real printer) and adds the user's offsets or the tiling step. ArrangeEnvelope and
        /// CanPrintEnv both read it.
        /// </summary>
        private PointF m_ptfOffset;
        private Pen m_Pen;
        private Brush m_BrushArea;
        private Pen m_PenArea;
        private Pen m_PenAreaI;
        /// <summary>
        /// Static because the static DrawBigDigits uses it. Begin_Print creates it and End_Print
        /// disposes it and sets it to null, so DrawBigDigits works only between those two calls.
        /// </summary>
        private static Pen m_PenDigit = null;
        private Pen m_PenThick;
        /// <summary>
        /// These five fonts are created for each envelope by CreateFonts from the current metrics.
        /// End_Print disposes the last set it finds.
        /// </summary>
        private Font m_Font;
        private Font m_FontBold;
        private Font m_FontIndex;
        private Font m_FontArea;
        private Font m_FontSub;

        /// <summary>
        /// Copies of the Settings page flags taken at the start of each Print_Page. The form
        /// drawers test them to choose front or back content.
        /// </summary>
        public bool m_PageEven;
        public bool m_PageOdd;
        /// <summary>
        /// Page counter. Begin_Print resets it. NextPage_GetData increments it in single-envelope
        /// mode, and the tiling overload of Print_Page increments it once per sheet. Side choice
        /// and record index both depend on it.
        /// </summary>
        public int m_PageNo;
        /// <summary>
        /// True when both even and odd pages are printed. Two-sided forms then use odd pages for
        /// the front and even pages for the back of the same record.
        /// </summary>
        public bool m_allPage;

        /// <summary>
        /// The drawing target. Every line, string, transform, measurement and paper-size query goes
        /// through this object.
        /// </summary>
        protected IPrinter m_Printer;

        /// <summary>
        /// Shared text alignments, finished in the static constructor. LeftBottom puts the bottom
        /// of the text at the given y, so a caption drawn at an underline's y sits on that line.
        /// </summary>
        public static StringFormat sfmtLeftBottom = new StringFormat(StringFormatFlags.NoWrap);
        public static StringFormat sfmtCenterBottom = new StringFormat(StringFormatFlags.NoWrap);
        public static StringFormat sfmtCenterCenter = new StringFormat();
        public static StringFormat sfmtCenterTop = new StringFormat(StringFormatFlags.NoWrap);

        /// <summary>
        /// PaperSize values are in hundredths of an inch. 827 × 1169 is A4, about 210 × 297 mm, and
        /// 1169 × 1654 is A3.
        /// </summary>
        public static PaperSize PaperSizeA4 = new PaperSize("A4", 827,1169);
        public static PaperSize PaperSizeA3 = new PaperSize("A3", 1169,1654);
        /// <summary>
        /// Indexed by the integer value of EnvelopeSize. The static constructor creates all 11
        /// slots before setting any field, so every index it uses must stay below 11 and match the
        /// enum's numbering.
        /// </summary>
        public static EnvelopeMetrics[] EnvelopesMetrics = new EnvelopeMetrics[11];
        /// <summary>
        /// Edition label. The constructor replaces it with the caller's value. DrawRussianITText
        /// compares it with one fixed edition name to choose between a one-line and a two-line text
        /// block.
        /// </summary>
        private string versionPEP = "Бесплатная версия";

        /// <summary>
        /// Builds the static size table once per process. For each size it sets the base sheet, the
        /// enum back-reference, the InitH and InitL measure rows, three font sizes, the text-block
        /// font size and the physical paper size. At the end it sets the alignment of the shared
        /// StringFormats.
        /// </summary>
        static PrintEnvelopeManager() {
            for (int i = 0; i < EnvelopesMetrics.Length; i++) {
                EnvelopesMetrics[i] = new EnvelopeMetrics();
            }
            // Base sheet for each size. C4 and B4 use A3, and every other entry set here uses A4.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].PaperSizeA = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].PaperSizeA = PaperSizeA4;

            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].PaperSizeA = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].PaperSizeA = PaperSizeA3;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].PaperSizeA = PaperSizeA3;

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].PaperSizeA = PaperSizeA4;

            EnvelopesMetrics[(int)EnvelopeSize.Form119].PaperSizeA       = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].PaperSizeA   = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].PaperSizeA    = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].PaperSizeA = PaperSizeA4;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].PaperSizeA = PaperSizeA4;

            // Back-reference so that code given only a metrics object can test metrics.envelope,
            // for example isForm119_newFamaly and the Form119_new offsets.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].envelope = EnvelopeSize.EnvelopeC6;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].envelope = EnvelopeSize.EnvelopeE65;

            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].envelope = EnvelopeSize.EnvelopeC5;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].envelope = EnvelopeSize.EnvelopeC4;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].envelope = EnvelopeSize.EnvelopeB4;

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].envelope = EnvelopeSize.FormJaF7p;

            EnvelopesMetrics[(int)EnvelopeSize.Form119].envelope = EnvelopeSize.Form119;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].envelope = EnvelopeSize.Form119_new;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].envelope = EnvelopeSize.Form119_ua;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].envelope = EnvelopeSize.Form119_Kamch;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].envelope = EnvelopeSize.Form119_Kamch;

            // Per-size layout measures handed to EnvelopeMetrics. The drawing code reads the
            // results back as H, h1–h4 and n and uses them as millimetres. Rows that share values
            // share the same layout.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].InitH(114, 75, 58.5F, 52, 8, 6.5F, 3, 19.5F, 32.5F, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].InitH(110, 75, 60.5F, 54, 8, 6.5F, 2, 13, 26, 1.5F);

            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].InitH(162, 120, 90, 82, 8, 8, 3, 19.5F, 34, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].InitH(229, 180, 145, 135, 10, 10, 3, 19.5F, 36, 2);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].InitH(250, 200, 165, 155, 10, 10, 3, 19.5F, 36, 2);

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].InitH(104, 75, 35.5F, 29, 6.5F, 6.5F, 3, 19.5F, 32.5F, 1.5F);

            EnvelopesMetrics[(int)EnvelopeSize.Form119].InitH(104, 75, 58.5F, 52, 6.5F, 6.5F, 3, 19.5F, 32.5F, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].InitH(104, 75, 50F, 52, 6.5F, 6.5F, 2, 19.5F, 32.5F, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].InitH(104, 75, 50F, 52, 6.5F, 6.5F, 2, 19.5F, 32.5F, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].InitH(104, 75, 50F, 52, 6.5F, 6.5F, 2, 19.5F, 32.5F, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].InitH(104, 75, 50F, 52, 6.5F, 6.5F, 2, 19.5F, 32.5F, 1.5F);

            // Horizontal counterparts read back as L and l1–l8. For every envelope row, the first
            // InitH value and the first InitL value are the same millimetre size that the
            // PaperSize rows below give in hundredths of an inch.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].InitL(162, 147, 5, 66, 70, 66, 5, 35, 30, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].InitL(220, 205, 5, 95, 95, 80, 20, 35, 30, 2);

            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].InitL(229, 204, 0, 100, 100, 85, 15, 40, 35, 2);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].InitL(324, 290, 0, 170, 120, 120, 15, 50, 50, 2);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].InitL(353, 320, 0, 190, 120, 120, 15, 50, 50, 2);

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].InitL(148, 134, 6, 65, 66, 66, 4, 28.5F, 30, 1.5F);

            EnvelopesMetrics[(int)EnvelopeSize.Form119].InitL(148, 134, 6, 65, 66, 66, 4, 28.5F, 30, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].InitL(148, 125, 6, 53, 68, 66, -7, 28.5F, 30, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].InitL(148, 125, 6, 53, 68, 66, -7, 28.5F, 30, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].InitL(148, 125, 6, 53, 68, 66, -7, 28.5F, 30, 1.5F);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].InitL(148, 125, 6, 53, 68, 66, -7, 28.5F, 30, 1.5F);

            // Point sizes read back as PositionsFont0, PositionsFont1 and PositionsFont2.
            // CreateFonts turns them into the caption font (0), the sub-caption font (1) and the
            // address fonts (2).
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].InitPositionFonts(8.25f, 6, 11);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].InitPositionFonts(8.25f, 6, 11);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].InitPositionFonts(11, 7.5f, 13);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].InitPositionFonts(11, 7.5f, 13);
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].InitPositionFonts(11, 7.5f, 13);

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].InitPositionFonts(8.25f, 6, 10);

            EnvelopesMetrics[(int)EnvelopeSize.Form119].InitPositionFonts(8.25f, 6, 10);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].InitPositionFonts(8.25f, 6, 10);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].InitPositionFonts(11, 4.5f, 13);

            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].InitPositionFonts(8.25f, 6, 10);
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].InitPositionFonts(8.25f, 6, 10);

            // Point size of the Verdana fonts that DrawRussianITText uses for the small text
            // block.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].SizeFontGALRIRIXText = 4.2f;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].SizeFontGALRIRIXText = 5.2f;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].SizeFontGALRIRIXText = 5.4f;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].SizeFontGALRIRIXText = 7.5f;
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].SizeFontGALRIRIXText = 7.5f;

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].SizeFontGALRIRIXText = 4.8f;

            EnvelopesMetrics[(int)EnvelopeSize.Form119].SizeFontGALRIRIXText = 6;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].SizeFontGALRIRIXText = 6;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].SizeFontGALRIRIXText = 6;

            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].SizeFontGALRIRIXText = 6;
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].SizeFontGALRIRIXText = 6;

            // Physical sheet sizes in hundredths of an inch: mm ÷ 25.4 × 100, rounded by
            // Convert.ToInt32. Example: 114 mm gives 448.82, which becomes 449. ArrangeEnvelope
            // matches these against the printer's paper list, and DrawPrintableArea compares them
            // with the printer's paper.
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC6].PaperSize = new PaperSize("конверт C6", Convert.ToInt32(448.82F), Convert.ToInt32(637.80F));
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeE65].PaperSize = new PaperSize("конверт DL", Convert.ToInt32(433.07F), Convert.ToInt32(866.14F));

            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC5].PaperSize = new PaperSize("конверт C5", Convert.ToInt32(637.80F), Convert.ToInt32(901.57F));
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeC4].PaperSize = new PaperSize("конверт C4", Convert.ToInt32(901.57F), Convert.ToInt32(1275.59F));
            EnvelopesMetrics[(int)EnvelopeSize.EnvelopeB4].PaperSize = new PaperSize("конверт B4", Convert.ToInt32(984.25F), Convert.ToInt32(1389.76F));

            EnvelopesMetrics[(int)EnvelopeSize.FormJaF7p].PaperSize = new PaperSize("посылочный ярлык", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));

            EnvelopesMetrics[(int)EnvelopeSize.Form119].PaperSize = new PaperSize("уведомление ф.119 (старое)", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));
            EnvelopesMetrics[(int)EnvelopeSize.Form119_new].PaperSize = new PaperSize("уведомление ф.119 (2008)", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));
            EnvelopesMetrics[(int)EnvelopeSize.Form119_ua].PaperSize = new PaperSize("уведомление ф.119 (Украина)", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));

            EnvelopesMetrics[(int)EnvelopeSize.Form119_Kamch].PaperSize = new PaperSize("уведомление ф.119 (Камчатка)", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));
            EnvelopesMetrics[(int)EnvelopeSize.Form119_Irkutsk].PaperSize = new PaperSize("уведомление ф.119 (Иркутск)", Convert.ToInt32(413.39F), Convert.ToInt32(582.68F));

            // Far line alignment puts the text above the point, Center centres it on the point,
            // and Near with centre alignment hangs it below the point. The last one is used for
            // captions written under a line or a box.
            sfmtLeftBottom.LineAlignment = StringAlignment.Far;
            sfmtCenterBottom.LineAlignment = StringAlignment.Far;
            sfmtCenterBottom.Alignment = StringAlignment.Center;
            sfmtCenterCenter.LineAlignment = StringAlignment.Center;
            sfmtCenterCenter.Alignment = StringAlignment.Center;
            sfmtCenterTop.LineAlignment = StringAlignment.Near;
            sfmtCenterTop.Alignment = StringAlignment.Center;
        }


        /// <summary>
        /// Stroke table for the large index digits. Each row holds up to seven (x, y) pairs on a
        /// grid of 0–1 across and 0–2 down, and a pair of -1 ends the row. DrawBigDigits reads only
        /// rows 0–9, scales each pair by 5 mm and joins consecutive points with lines.
        /// </summary>
        private static short[,] _IndexDigits = new short[,]{
			{0,0,  0,2,  1,2,  1,0,  0,0,  -1,-1,-1,-1},
			{0,1,  1,0,  1,2,  1,2,  -1,-1,-1,-1,-1,-1},
			{0,0,  1,0,  1,1,  0,2,  1,2,   -1,-1,-1,-1},
			{0,0,  1,0,  0,1,  1,1,  0,2,  -1,-1,-1,-1},
			{0,0,  0,1,  1,1,  1,0,  1,2,  -1,-1,-1,-1},
			{1,0,  0,0,  0,1,  1,1,  1,2,  0,2,  -1,-1},
			{1,0,  0,1,  0,2,  1,2,  1,1,  0,1,  -1,-1},
			{0,0,  1,0,  0,1,  0,2,  -1,-1,  -1,-1,  -1,-1},
			{0,0,  0,2,  1,2,  1,0,  0,0,  0,1,1,1},
			{0,2,  1,1,  1,0,  0,0,  0,1,  1,1,-1,-1},
			{0,2,  1,1,  1,0,  0,0,  0,1,  1,1,-1,-1}
								};

        /// <summary>
        /// Running record index used only when printing reversed with several envelopes per sheet.
        /// NextPage_GetData reads it and then increments it, so it never resets within one manager.
        /// </summary>
        public int indexArrayForPrintReversedAdnEnv = 0;
        /// <summary>
        /// Largest number of tiles placed on one sheet so far. It starts at 1 in Begin_Print, and
        /// NextPage_GetData multiplies it by the sheet number to find the first record of later
        /// sheets.
        /// </summary>
        public int m_CountEnvOnPage = 1;
        /// <summary>
        /// Remainder of record count ÷ 4, set by PrepareForReversedAndPrintSomeEnv. The tiling loop
        /// ends a sheet when the returned record index equals it. With 10 records it is 2.
        /// </summary>
        private int printReversedForFirstPage = 0;

        private static float[] _SizeFontGALRIRIXText = new float[] { 4.2F, 5.2F, 5.4F, 7.5F, 7.5F, 6, 6 };

        /// <summary>
        /// log4net logger for this class. Frame-drawing methods write paired "{" and "}" debug
        /// lines around their work.
        /// </summary>
        protected log4net.ILog log = log4net.LogManager.GetLogger(typeof(PrintEnvelopeManager));

        /// <summary>
        /// Only stores its arguments, and no drawing object is created here. Callers must call
        /// Begin_Print before any Print_Page so that the pens and brush exist, and call End_Print
        /// afterwards to release them.
        /// </summary>
        public PrintEnvelopeManager(IPrinter printer, Data[] dataarr, bool textGALRIRIX, string version) {
            GALRIRIXText = textGALRIRIX;
            versionPEP = version;
            m_DataArr = dataarr;
            m_Printer = printer;
        }

        /// <summary>
        /// Returns the start position of a frame of FrameSize inside PageSize. For example, Middle
        /// with page 210, frame 162 and offset 3 gives 3 + 0.5 * 48 = 27. Right gives 3 + 48 = 51.
        /// None keeps the offset as it is. Any other mode, Left included, also gives the offset
        /// itself.
        /// </summary>
        private float AlignPosition(AlignMode mode, float PageSize, float FrameSize, float Offset) {
            if (mode == AlignMode.None) return Offset;
            else if (mode == AlignMode.Middle) return Convert.ToSingle(Offset + 0.5 * (PageSize - FrameSize));
            else if (mode == AlignMode.Right) return Convert.ToSingle(Offset + (PageSize - FrameSize));
            return Offset;
        }

        private void Swap(ref float a, ref float b) {
            float t = a;
            a = b;
            b = t;
        }
        /// <summary>
        /// Draws a green line star and a 400 mm square around (0, 0) under the current transform,
        /// with coordinate labels. It shows where the transform puts the origin and the axes. It
        /// uses m_BrushArea, so Begin_Print must have run.
        /// </summary>
        private void TestGraphic() {
            using (Pen pen = new Pen(Color.FromArgb(0, 255, 0), 0.1f)) {
                m_Printer.DrawLine(pen, 0, 0, 0, 200);
                m_Printer.DrawLine(pen, 0, 0, 200, 200);
                m_Printer.DrawLine(pen, 0, 0, 200, 0);

                m_Printer.DrawLine(pen, 0, 0, 0, -200);
                m_Printer.DrawLine(pen, 0, 0, -200, -200);
                m_Printer.DrawLine(pen, 0, 0, -200, 0);

                m_Printer.DrawLine(pen, 0, 0, -200, 200);
                m_Printer.DrawLine(pen, 0, 0, 200, -200);

                m_Printer.DrawLine(pen, 200, 200, -200, 200);
                m_Printer.DrawLine(pen, -200, 200, -200, -200);
                m_Printer.DrawLine(pen, -200, -200, 200, -200);
                m_Printer.DrawLine(pen, 200, -200, 200, 200);
            }

            using (Font fnt8 = new Font("Arial", 8)) {
                m_Printer.DrawString("0,0", fnt8, m_BrushArea, 0, 0, sfmtCenterCenter);
                m_Printer.DrawString("100,0", fnt8, m_BrushArea, 100, 0, sfmtCenterCenter);
                m_Printer.DrawString("100,100", fnt8, m_BrushArea, 100, 100, sfmtCenterCenter);
                m_Printer.DrawString("0,100", fnt8, m_BrushArea, 0, 100, sfmtCenterCenter);
                m_Printer.DrawString("-100,0", fnt8, m_BrushArea, -100, 0, sfmtCenterCenter);
                m_Printer.DrawString("-100,100", fnt8, m_BrushArea, -100, 100, sfmtCenterCenter);
                m_Printer.DrawString("0,-100", fnt8, m_BrushArea, 0, -100, sfmtCenterCenter);
                m_Printer.DrawString("100,-100", fnt8, m_BrushArea, 100, -100, sfmtCenterCenter);
                m_Printer.DrawString("-100,-100", fnt8, m_BrushArea, -100, -100, sfmtCenterCenter);
                m_Printer.DrawString("200,0", fnt8, m_BrushArea, 200, 0, sfmtCenterCenter);
                m_Printer.DrawString("200,200", fnt8, m_BrushArea, 200, 200, sfmtCenterCenter);
                m_Printer.DrawString("0,200", fnt8, m_BrushArea, 0, 200, sfmtCenterCenter);
                m_Printer.DrawString("-200,0", fnt8, m_BrushArea, -200, 0, sfmtCenterCenter);
                m_Printer.DrawString("-200,200", fnt8, m_BrushArea, -200, 100, sfmtCenterCenter);
                m_Printer.DrawString("0,-200", fnt8, m_BrushArea, 0, -200, sfmtCenterCenter);
                m_Printer.DrawString("200,-200", fnt8, m_BrushArea, 200, -200, sfmtCenterCenter);
                m_Printer.DrawString("-200,-200", fnt8, m_BrushArea, -200, -200, sfmtCenterCenter);
            }
        }

        /// <summary>
        /// Places the envelope on whatever sheet the printer reports, when no matching envelope
        /// paper is found or the user forces A4 or asks to ignore size. It only changes the surface
        /// transform; nothing is drawn.
        /// </summary>
        private void ArrangeEnvelopeOnUnfoundPaperSize(EnvelopeMetrics metrics) {
            Settings settings = Settings.GetInstance();

            // envW takes metrics.H and envH takes metrics.L. The page size is converted from
            // hundredths of an inch to millimetres, so all the arithmetic below is in millimetres.
            float envW = metrics.H;
            float envH = metrics.L;
            PaperSize page = m_Printer.PaperSize;
            float pageW = PrinterOutToImage.HundredthsOfAnInchToMillimetr(page.Width);
            float pageH = PrinterOutToImage.HundredthsOfAnInchToMillimetr(page.Height);

            // Flipped pages get a 180° turn at the end of this method. The choice is made in
            // NeedFlip from the page number and the even/odd settings.
            bool okFlip = NeedFlip(settings, metrics);

            // When tiling, the alignment is forced to Left and Right so that every tile starts
            // from the same corner, and CalculateOffset's step moves each tile from there.
            // Otherwise the user's envelope alignment applies.
            AlignMode XAlign = settings.APrintSomeEnv ? AlignMode.Left : settings.AEnvAligmnentH;
            AlignMode YAlign = settings.APrintSomeEnv ? AlignMode.Right : settings.AEnvAligmnentV;

            if (!settings.ATranspose) {
                if (!okFlip) {
                    // When not flipped, the vertical alignment goes through Settings.Revert before
                    // use. When flipped, it is used as set.
                    YAlign = Settings.Revert(YAlign);
                }

                // X and Y are crossed here. The horizontal alignment uses m_ptfOffset.Y and
                // becomes the y argument of the translate, and the vertical one uses m_ptfOffset.X
                // and becomes the x argument. Example: Middle with page width 210, envelope 114
                // and offset.Y 3 gives 3 + 48 = 51.
                float Absc = AlignPosition(XAlign, pageW, envW, m_ptfOffset.Y);
                float Ord = AlignPosition(YAlign, pageH, envH, m_ptfOffset.X);

                // Ord is the x move and Absc the y move, in millimetres.
                m_Printer.TranslateTransform(Ord, Absc);
            } else {
                // In transpose mode the surface turns 90°, then moves by -envW so the turned
                // envelope lands in positive space. The moves below are made in this rotated
                // frame.
                m_Printer.RotateTransform(90);
                m_Printer.TranslateTransform(0, -envW);
                // Vertical placement in the rotated frame. Right adds only the offsets. Middle
                // adds half of (envW − pageW), for example 0.5 × (114 − 210) = −48. None adds the
                // full difference. Any other value adds nothing here.
                if (YAlign == AlignMode.Right) m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X);
                else if (YAlign == AlignMode.Middle) m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X + 0.5f * (envW - pageW));
                else if (YAlign == AlignMode.None) m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X + (envW - pageW));

                // Horizontal placement, applied on top of the vertical move above. None adds the
                // offsets again, Middle adds half of (pageH − envH), and Right adds the full
                // difference.
                if (XAlign == AlignMode.None) {
                    m_Printer.TranslateTransform(m_ptfOffset.Y, m_ptfOffset.X);
                } else if (XAlign == AlignMode.Middle) {
                    m_Printer.TranslateTransform(m_ptfOffset.Y + 0.5f * (pageH - envH), m_ptfOffset.X);
                } else if (XAlign == AlignMode.Right) {
                    m_Printer.TranslateTransform(m_ptfOffset.Y + pageH - envH, m_ptfOffset.X);
                }
            }

            // For a flipped page the paper size is read again, the surface moves back by the page
            // height and width, and it turns 180°, so everything drawn afterwards comes out upside
            // down on the sheet.
            if (okFlip) {
                PaperSize pagefl = m_Printer.PaperSize;
                float pageWfl = PrinterOutToImage.HundredthsOfAnInchToMillimetr(pagefl.Width);
                float pageHfl = PrinterOutToImage.HundredthsOfAnInchToMillimetr(pagefl.Height);

                m_Printer.TranslateTransform(-pageHfl, -pageWfl);
                m_Printer.RotateTransform(180);
            }
        }

        /// <summary>
        /// Chooses between two placements. If the printer has paper close to the envelope's own
        /// size, and the user has not forced A4 or asked to ignore size, the envelope is the sheet
        /// and only the offset applies. Otherwise the envelope is placed on the reported sheet.
        /// </summary>
        private void ArrangeEnvelope(EnvelopeSize env) {
            PaperSize sizeEnv = Factory.Metrics(env).PaperSize;
            // A null result means no printer paper size is close enough to the envelope's
            // PaperSize, which sends the layout to ArrangeEnvelopeOnUnfoundPaperSize.
            PaperSize sizePrinter = PrintingUtils.FindNearPaperSize(sizeEnv, m_Printer.PaperSizes);
            Settings settings = Settings.GetInstance();
            if (sizePrinter == null || settings.AIgnoreSize || settings.AFixSizeA4) {
                ArrangeEnvelopeOnUnfoundPaperSize(Factory.Metrics(env));
            } else {
                log.Debug("##########################################################");
                log.DebugFormat("m_ptfOffset.X = {0}, m_ptfOffset.Y = {1}", m_ptfOffset.X, m_ptfOffset.Y);
                log.Debug("##########################################################");

                // The envelope paper is fed directly, so its top-left corner is the sheet's corner
                // shifted by the printable-area and user offsets. No alignment or rotation is
                // needed.
                m_Printer.TranslateTransform(m_ptfOffset.X, m_ptfOffset.Y);
                m_Printer.Echo("paper size is found!");
            }
        }

        /// <summary>
        /// Creates the pens, brush and digit pen shared by all drawing, and resets the page
        /// counters. Frames are dark blue when ADrawFrames is set and grey otherwise. Fonts are
        /// made later, for each envelope, in CreateFonts.
        /// </summary>
        public void Begin_Print() {
            Color color = Color.DarkBlue;
            if (!Settings.GetInstance().ADrawFrames) {
                color = Color.Gray;
            }
            // Pen widths are in millimetres: 0.1 for hairlines, 0.15 with round caps for the
            // writing lines, 0.3 for the index boxes and the stamp corner, and 0.8 for the thick
            // borders on the forms.
            m_Pen = new Pen(color, 0.1f);
            m_PenArea = new Pen(color, 0.15f);
            m_PenArea.StartCap = System.Drawing.Drawing2D.LineCap.Round;
            m_PenArea.EndCap = System.Drawing.Drawing2D.LineCap.Round;
            m_PenAreaI = new Pen(color, 0.3f);

            m_BrushArea = new SolidBrush(color);

            // Black 1 mm pen with round caps for the large index digits, so the strokes join
            // smoothly at corners.
            m_PenDigit = new Pen(Color.Black, 1f);
            m_PenDigit.StartCap = System.Drawing.Drawing2D.LineCap.Round;
            m_PenDigit.EndCap = System.Drawing.Drawing2D.LineCap.Round;

            m_PenThick = new Pen(color, 0.8f);

            // Starting from 0 makes the first NextPage_GetData, or the first tiled sheet, work on
            // page 1.
            m_PageNo = 0;

            // A fresh print job starts with one envelope per sheet. The tiling loop raises this
            // value once it knows how many tiles fit.
            m_CountEnvOnPage = 1;
        }

        /// <summary>
        /// Disposes the fonts, pens and brush and sets them to null. Everything sits in one try
        /// block, so the first failure, such as a null font when no page was drawn, skips the
        /// remaining disposals and is only logged.
        /// </summary>
        public void End_Print() {
            try {
                m_Font.Dispose();
                m_Font = null;

                m_FontBold.Dispose();
                m_FontBold = null;

                m_FontIndex.Dispose();
                m_FontIndex = null;

                m_FontArea.Dispose();
                m_FontArea = null;

                m_Pen.Dispose();
                m_Pen = null;

                m_PenArea.Dispose();
                m_PenArea = null;

                m_PenDigit.Dispose();
                m_PenDigit = null;

                m_PenThick.Dispose();
                m_PenThick = null;

                m_BrushArea.Dispose();
                m_BrushArea = null;
            } catch (Exception ex) {
                log.Error("error in End_Print", ex);
            }
        }

        /// <summary>
        /// Sets m_ptfOffset in millimetres for the envelope about to be drawn. A preview starts at
        /// (0, 0). A real printer starts at minus the printable-area origin, so that drawing at 0
        /// lands on the physical edge and not on the printable edge. The user offsets or the tiling
        /// step are then added.
        /// </summary>
        private void CalculateOffset(EnvelopeMetrics metrics, float diffX, float diffY) {
            Settings settings = Settings.GetInstance();
            bool okFlip = NeedFlip(settings, metrics);

            // Preview output has no hardware margin, so no printable-area correction is needed.
            if (!m_okRealPrinter) {
                m_ptfOffset = new PointF(0, 0);
            } else {
                RectangleF area = m_Printer.PrintableArea;
                float printableTop = area.Top;
                float printableLeft = area.Left;

                // On a flipped page the printable origin is mirrored, so its signs are inverted
                // before the conversion below.
                if (okFlip) {
                    printableTop = -printableTop;
                    printableLeft = -printableLeft;
                }

                // PrintableArea is in inches here. Multiplying by −25.4 turns it into a millimetre
                // shift back toward the sheet edge. Example: a left edge of 0.17 in gives −4.318
                // mm.
                PointF ptfPaper = new PointF(printableLeft, printableTop);

                ptfPaper.X *= -25.4F;
                ptfPaper.Y *= -25.4F;

                m_ptfOffset = ptfPaper;
            }

            // When tiling, a zero step means the first tile in its row or column, which uses the
            // page margin. A non-zero step is the position CanPrintEnv worked out from the
            // previous tile and is used as is. On flipped pages X is subtracted because the axis
            // runs the other way.
            if (settings.APrintSomeEnv) {
                if (okFlip) {
                    m_ptfOffset.X -= (diffX == 0 ? settings.AMarginLeft + diffX : diffX);
                    m_ptfOffset.Y += (diffY == 0 ? settings.AMarginTop + diffY : diffY);
                } else {
                    m_ptfOffset.X += (diffX == 0 ? settings.AMarginLeft + diffX : diffX);
                    m_ptfOffset.Y += (diffY == 0 ? settings.AMarginTop + diffY : diffY);
                }
            } else {
                // Single envelope: the user's offsets are added, with X subtracted on a flipped
                // page.
                if (okFlip) {
                    m_ptfOffset.X -= settings.AXEnvOffset;
                    m_ptfOffset.Y += settings.AYEnvOffset;
                } else {
                    m_ptfOffset.X += settings.AXEnvOffset;
                    m_ptfOffset.Y += settings.AYEnvOffset;
                }
            }
        }

        /// <summary>
        /// Builds the five fonts for one envelope from its metrics. The address fonts are Verdana
        /// in points. The index font is in millimetres at 70% of h3, the height of the destination
        /// index box, so the digits fit inside it. The captions use the caption family in italic.
        /// </summary>
        private void CreateFonts(EnvelopeMetrics metrics) {
            m_Font = new Font("Verdana", metrics.PositionsFont2, FontStyle.Regular, GraphicsUnit.Point);
            m_FontBold = new Font("Verdana", metrics.PositionsFont2, FontStyle.Bold, GraphicsUnit.Point);
            // h3 is also the box height in DrawZipFrames and in Print_Page's index rectangle, so
            // changing the factor changes how full that box looks.
            m_FontIndex = new Font("Verdana", metrics.h3 * 0.7F, FontStyle.Regular, GraphicsUnit.Millimeter);
            m_FontArea = new Font(_FontFamilyArea, metrics.PositionsFont0, FontStyle.Italic, GraphicsUnit.Point);
            m_FontSub = new Font(_FontFamilyArea, metrics.PositionsFont1, FontStyle.Italic, GraphicsUnit.Point);
        }

        /// <summary>
        /// Picks m_Data and returns the record index it used, in one of three ways described below.
        /// Indexes past the end repeat the last record. An empty m_DataArr makes every branch fail
        /// when indexing. In single-envelope mode it also advances m_PageNo, so it must run before
        /// anything reads the page number.
        /// </summary>
        private int NextPage_GetData(int currentCountEnvOnPage) {
            Settings settings = Settings.GetInstance();

            int dataarrIndex;
            // Two-sided forms with both sides printed: two pages per record, and the index here is
            // 0-based.
            if (EnvelopeMetrics.HasSecondPage(settings.AEnvelopeSize) && m_allPage) {
                if (m_CountEnvOnPage == 1 && currentCountEnvOnPage == 0) {
                    // Single envelope per sheet: the page number is incremented first, then (page
                    // − 1) / 2 is taken. Pages 1 and 2 give record 0, pages 3 and 4 give record 1.
                    dataarrIndex = ((m_PageNo = m_PageNo + 1) - 1) / 2;
                } else {
                    // Tiling: tiles on a sheet follow the records of all earlier sheet pairs.
                    // Example: 4 per sheet, page 3, tile 2 gives 4 × 1 + 2 − 1 = 5.
                    dataarrIndex = m_CountEnvOnPage * ((m_PageNo - 1) / 2) + currentCountEnvOnPage - 1;
                }
                // Clamps the index to the array. Both overflow and a negative value fall back to
                // an end record instead of throwing.
                if (dataarrIndex >= m_DataArr.Length) m_Data = m_DataArr[m_DataArr.Length - 1];
                else if (dataarrIndex <= 0) m_Data = m_DataArr[0];
                else m_Data = m_DataArr[dataarrIndex];
            } else if (settings.APrintReversed && settings.APrintSomeEnv) {
                // Reads first and then increments, so the value returned on the next line is the
                // 1-based position of the record just used.
                m_Data = m_DataArr[indexArrayForPrintReversedAdnEnv++];
                dataarrIndex = indexArrayForPrintReversedAdnEnv;
            } else {
                // Default mode uses a 1-based index; the lookup below subtracts 1.
                if (m_CountEnvOnPage == 1 && currentCountEnvOnPage == 0) {
                    dataarrIndex = m_PageNo = m_PageNo + 1;
                } else {
                    // Tile index across sheets. Example: 4 per sheet, page 2, tile 3 gives 4 × 1 +
                    // 3 = 7, which is record 6.
                    dataarrIndex = m_CountEnvOnPage * (m_PageNo - 1) + currentCountEnvOnPage;
                }
                // An index of 0 or less maps to the first record, and one past the end maps to the
                // last.
                if (dataarrIndex >= m_DataArr.Length) m_Data = m_DataArr[m_DataArr.Length - 1];
                else m_Data = m_DataArr[dataarrIndex <= 0 ? 0 : dataarrIndex - 1];
            }
            // The tiling loop compares this value with m_DataArr.Length and with
            // printReversedForFirstPage to decide whether another tile is needed.
            return dataarrIndex;
        }

        /// <summary>
        /// Draws six dotted stencils for hand-written index digits, 9 mm apart, starting 10 mm
        /// right of the origin. Each stencil is a 5 × 10 mm cell: three rows of dots, two sides and
        /// two diagonals, with dots 1 mm apart. It matches the grid DrawBigDigits uses at origin +
        /// (10, 4).
        /// </summary>
        private void DrawZipDottedFrames(Brush brushBigIndex, PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            log.Debug("DrawZipDottedFrames { ");
            float dotsize = 0.3F;
            // nZone starts at 1, so the first cell's left edge is at origin.X + 10 and its right
            // edge at origin.X + 15.
            for (int nZone = 1; nZone <= 6; nZone++) {
                for (int dotindex = 0; dotindex < 6; dotindex++) {
                    // Horizontal dot rows at 4, 9 and 14 mm below the origin, the top, middle and
                    // bottom of the cell. Dots are 0.25 mm wide and 0.3 mm tall, centred on their
                    // points.
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 1 + dotindex * 1 - 0.125F, origin.Y + 4 - dotsize / 2, 0.25F, dotsize);
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 1 + dotindex * 1 - 0.125F, origin.Y + 9 - dotsize / 2, 0.25F, dotsize);
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 1 + dotindex * 1 - 0.125F, origin.Y + 14 - dotsize / 2, 0.25F, dotsize);
                    // Diagonals run from the top-right to the bottom-left of each half of the
                    // cell. x goes down by 1 mm while y goes up by 1 mm.
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 6 - dotindex * 1 - 0.125F, origin.Y + 4 + dotindex * 1 - dotsize / 2, 0.25F, dotsize);
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 6 - dotindex * 1 - 0.125F, origin.Y + 9 + dotindex * 1 - dotsize / 2, 0.25F, dotsize);
                }
                // Eleven dots from y + 4 to y + 14 draw the left and right sides of the cell.
                for (int dotindex = 0; dotindex < 11; dotindex++) {
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 1 - 0.125F, origin.Y + 4 + dotindex * 1 - 0.125F, 0.25F, 0.25F);
                    g.FillEllipse(brushBigIndex, origin.X + nZone * 9 + 6 - 0.125F, origin.Y + 4 + dotindex * 1 - 0.125F, 0.25F, 0.25F);
                }
            }
            log.Debug("DrawZipDottedFrames } ");
        }

        /// <summary>
        /// Draws an L-shaped corner, 15 mm each way, marking the top-right of the stamp place. For
        /// ordinary envelopes it also centres a "stamp place" caption in the 15 × 15 mm square
        /// under the corner.
        /// </summary>
        private void DrawPostMarkFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            log.Debug("DrawPostMarkFrame { ");
            g.Echo("///////////////// Место марки .. {");

            // Corner position: l1 − l2 from the origin across and h1 above it. Form119_new moves
            // it 2.5 mm further down.
            float xbegin = origin.X - metrics.l2 + metrics.l1;
            float ybegin = origin.Y - metrics.h1;

            if (metrics.envelope == EnvelopeSize.Form119_new)
                ybegin += 2.5f;

            // One stroke goes 15 mm to the left and one 15 mm down from the corner point.
            g.DrawLine(m_PenAreaI, xbegin, ybegin, xbegin - 15, ybegin);
            g.DrawLine(m_PenAreaI, xbegin, ybegin, xbegin, ybegin + 15);


            // The caption is left off the forms, letters and notifies, where the page layout is
            // different.
            if (!m_okEnvelopeOrF119) {
                RectangleF area = new RectangleF(origin.X - metrics.l2 + metrics.l1 - 15, origin.Y - metrics.h1, 15, 15);
                g.DrawString("Место марки", m_FontArea, m_BrushArea, area, sfmtCenterCenter);
            }
            g.Echo("///////////////// Место марки .. }");
            log.Debug("DrawPostMarkFrame } ");
        }

        private void DrawDestinationAddressFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics, FontTextWidth wid) {
            log.Debug("DrawDestinationAddressFrame { ");
            float xbegin = origin.X + metrics.l3;
            // The line positions −32.5, −26, −19.5, −13, −6.5 and 0 must match the y values
            // DrawDestinationAddress uses to place the text.
            g.DrawLine(m_PenArea, xbegin + wid.ToName, origin.Y - 32.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 32.5F);
            g.DrawLine(m_PenArea, xbegin, origin.Y - 26F, origin.X + metrics.l3 + metrics.l4, origin.Y - 26F);
            g.DrawLine(m_PenArea, xbegin + wid.ToAddr, origin.Y - 19.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 19.5F);
            g.DrawLine(m_PenArea, xbegin, origin.Y - 13F, origin.X + metrics.l3 + metrics.l4, origin.Y - 13F);
            g.DrawLine(m_PenArea, xbegin, origin.Y - 6.5F, origin.X + metrics.l3 + metrics.l4, origin.Y - 6.5F);
            // The Form119_new family has no bottom line and uses a 2.75 mm bold caption font
            // instead of the italic caption font.
            if (!isForm119_newFamaly(metrics.envelope)) {
                g.DrawLine(m_PenArea, xbegin, origin.Y, origin.X + metrics.l3 + metrics.l4, origin.Y);
                DrawTextDestinationAddressDrames(xbegin, origin.Y, g, metrics, m_FontArea);
            } else {
                // The temporary font is disposed right after the captions are drawn.
                using (Font f = new Font(_FontFamilyArea, 2.75F, FontStyle.Bold, GraphicsUnit.Millimeter)) {
                    DrawTextDestinationAddressDrames(xbegin, origin.Y, g, metrics, f);
                }
            }
            log.Debug("DrawDestinationAddressFrame } ");
        }

        /// <summary>
        /// Draws the two destination captions with their bottoms on the first and third lines, 32.5
        /// and 19.5 mm above y.
        /// </summary>
        private void DrawTextDestinationAddressDrames(float x, float y, IPrinter g, EnvelopeMetrics metrics, Font font) {
            log.Debug("DrawTextDestinationAddressDrames { ");
            // Form119_new uses the word "address" for the second caption, and the others use
            // "where".
            string kuda = metrics.envelope == EnvelopeSize.Form119_new ? "адрес " : "Куда ";
            g.DrawString(kuda, font, m_BrushArea, x, y - 19.5F, sfmtLeftBottom);
            g.DrawString("Кому ", font, m_BrushArea, x, y - 32.5F, sfmtLeftBottom);
            log.Debug("DrawTextDestinationAddressDrames } ");
        }

        /// <summary>
        /// Prints the destination block into the lines from DrawDestinationAddressFrame. Envelopes
        /// print ToName and ToAddr. Forms, letters and notifies print the sender's name and address
        /// instead. In notify mode the address comes from NotifyAddrFrom.
        /// </summary>
        private void DrawDestinationAddress(PointF origin, IPrinter g, EnvelopeMetrics metrics, FontTextWidth wid) {
            // The name is always the first field here; the address choice below also depends on
            // FormEnvelopeData.isNotify.
            string destination1 = Convert.ToString(m_okEnvelopeOrF119 ? m_Data.FromName : m_Data.ToName);
            string destination2 = string.Empty;

            if (FormEnvelopeData.isNotify)
                destination2 = Convert.ToString(m_okEnvelopeOrF119 ? m_Data.NotifyAddrFrom : m_Data.ToAddr);
            else
                destination2 = Convert.ToString(m_okEnvelopeOrF119 ? m_Data.FromAddr : m_Data.ToAddr);

            // l is the usable line length: the larger of l4 and l1 − l2 − l3.
            float l = metrics.l4 > metrics.l1 - metrics.l2 - metrics.l3 ? metrics.l4 : metrics.l1 - metrics.l2 - metrics.l3;

            Font f; float textwidth, fsize; int i;

            /* (1-я строка) */ {
                // The name gets two lines. The bold font shrinks by 1 pt at a time from
                // PositionsFont2 until the whole name fits in 2l minus the caption width, and
                // stops once the size is down to 7 pt. Example: l = 100 and a caption of 12 mm
                // gives 188 mm.
                string s = destination1.Trim();
                f = m_FontBold; textwidth = g.MeasureString(s, f).Width; fsize = metrics.PositionsFont2;
                // This check only chooses the size. The name is then split with CalcWrap, and any
                // text left after the second line is not printed.
                while (textwidth > 2F * l - wid.ToName && fsize > 7) {
                    fsize--;
                    f = new Font("Verdana", fsize, FontStyle.Bold, GraphicsUnit.Point);
                    textwidth = g.MeasureString(s, f).Width;
                }
                // The first line is shorter by the caption width because it starts after the "to
                // whom" caption.
                i = CalcWrap(g, f, l - wid.ToName, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1 + wid.ToAddr, origin.Y - 32, sfmtLeftBottom);
                s = s.Substring(i).Trim();

                // The second line uses the full length and starts at the left edge of the block.
                i = CalcWrap(g, f, l, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1, origin.Y - 31.7F + 6.2F, sfmtLeftBottom);
                s = s.Substring(i).Trim();
            }
            /* (2-я строка) */ {
                // The address gets four lines, so it shrinks until it fits in 4l minus the "where"
                // caption width, with the same 7 pt floor.
                string s = destination2.Trim();
                f = m_Font; textwidth = g.MeasureString(s, f).Width; fsize = metrics.PositionsFont2;
                // The shrink loop measures the whole string against the combined budget. Real
                // wrapping at word breaks can still leave text over after the fourth line, and
                // that text is dropped.
                while (textwidth > 4F * l - wid.ToAddr && fsize > 7) {
                    fsize--;
                    f = new Font("Verdana", fsize, FontStyle.Regular, GraphicsUnit.Point);
                    textwidth = g.MeasureString(s, f).Width;
                }
                // Line bottoms sit 0.6–0.7 mm below the underlines at −19.5, −13, −6.5 and 0, so
                // the text rests on them. The first line starts after the caption.
                i = CalcWrap(g, f, l - wid.ToAddr, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1 + wid.ToAddr, origin.Y - 18.8F, sfmtLeftBottom);
                s = s.Substring(i).Trim();

                // The remaining address lines each take the full length l and start at the left
                // edge of the block.
                i = CalcWrap(g, f, l, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1, origin.Y - 12.4F, sfmtLeftBottom);
                s = s.Substring(i).Trim();

                i = CalcWrap(g, f, l, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1, origin.Y - 5.8F, sfmtLeftBottom);
                s = s.Substring(i).Trim();

                i = CalcWrap(g, f, l, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X + metrics.l3 + 1, origin.Y + 0.6F, sfmtLeftBottom);
                s = s.Substring(i).Trim();
            }
        }

        /// <summary>
        /// Draws the sender block: the "from whom" and "from where" captions with lines after them,
        /// then n − 1 plain lines, all 6.5 mm apart. With n = 3 the lines are at h2 + 19.5, h2 +
        /// 13, h2 + 6.5 and h2 above the origin.
        /// </summary>
        private void DrawSourceAddressFrame(PointF origin, IPrinter g, EnvelopeMetrics metrics, FontTextWidth wid) {
            log.Debug("DrawSourceAddressFrame { ");
            // The top of the block is n × 6.5 mm above the h2 line, so more sender lines push the
            // block upward.
            g.DrawString("От кого ", m_FontArea, m_BrushArea, origin.X - metrics.l2, origin.Y - metrics.h2 - metrics.n * 6.5F, sfmtLeftBottom);
            g.DrawLine(m_PenArea, origin.X - metrics.l2 + wid.FromName, origin.Y - metrics.h2 - metrics.n * 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - metrics.n * 6.5F);
            g.DrawString("Откуда ", m_FontArea, m_BrushArea, origin.X - metrics.l2, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F, sfmtLeftBottom);
            g.DrawLine(m_PenArea, origin.X - metrics.l2 + wid.FromAddr + 0.5F, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F);
            // Plain lines from the h2 line upward, one for each nLineIndex from 0 to n − 2.
            // Together with the two caption lines that makes n + 1 lines in all.
            for (int nLineIndex = 0; nLineIndex <= metrics.n - 2; nLineIndex++) {
                g.DrawLine(m_PenArea, origin.X - metrics.l2, origin.Y - metrics.h2 - nLineIndex * 6.5F, origin.X - metrics.l2 + metrics.l5, origin.Y - metrics.h2 - nLineIndex * 6.5F);
            }
            log.Debug("DrawSourceAddressFrame } ");
        }
        /// <summary>
        /// Prints the sender into the lines from DrawSourceAddressFrame. The name gets one line
        /// after its caption. The address gets the caption line, n − 1 full lines and a last short
        /// line beside the sender index box. Text left over after that is not printed.
        /// </summary>
        private void DrawSourceAddress(PointF origin, IPrinter g, EnvelopeMetrics metrics, FontTextWidth wid) {
            string destination = m_Data.FromName;

            Font f; float textwidth, fsize, l; int i; string s;
            /* (1-я строка) */ {
                s = destination;
                f = m_Font; textwidth = g.MeasureString(s, f).Width; fsize = metrics.PositionsFont2;
                // The name never wraps. It shrinks until it fits beside its caption within l5,
                // stopping at 7 pt, and is then drawn in full even if it still overflows.
                while (textwidth > metrics.l5 - wid.FromName && fsize > 7) {
                    fsize--;
                    f = new Font("Verdana", fsize, FontStyle.Regular, GraphicsUnit.Point);
                    textwidth = g.MeasureString(s, f).Width;
                }
                // The name's bottom is 0.4 mm below its line at h2 + n × 6.5 above the origin.
                g.DrawString(s, f, Brushes.Black, origin.X - metrics.l2 + 1 + wid.FromName, origin.Y - metrics.h2 - metrics.n * 6.5F + 0.4F, sfmtLeftBottom);
            }
            /* (2-я строка) */ {
                // The wrap width for the address is half of l5 + l3 + l2, and the shrink loop
                // below checks against 3 × l5.
                l = Convert.ToSingle(0.5 * (metrics.l5 + metrics.l3 + metrics.l2));

                s = FormEnvelopeData.isNotify ? m_Data.NotifyAddrFrom.Trim() : m_Data.FromAddr.Trim();
                f = m_Font; textwidth = g.MeasureString(s, f).Width; fsize = metrics.PositionsFont2;
                // The size check uses the whole address against three line lengths less the
                // caption width, with the 7 pt floor.
                while (textwidth > 3 * metrics.l5 - wid.FromAddr && fsize > 7) {
                    fsize--;
                    f = new Font("Verdana", fsize, FontStyle.Regular, GraphicsUnit.Point);
                    textwidth = g.MeasureString(s, f).Width;
                }

                // The first address line starts after the caption, offset by 1.5 mm, and sits 0.7
                // mm below its underline.
                i = CalcWrap(g, f, l - wid.FromAddr, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X - metrics.l2 + 1.5F + wid.FromAddr, origin.Y - metrics.h2 - metrics.n * 6.5F + 7.2F, sfmtLeftBottom);
                s = s.Substring(i).Trim();
            }
            // Middle lines follow at 6.5 mm steps. With n = 3 the line bottoms land at h2 + 12.3,
            // h2 + 5.8 and h2 − 0.7 above the origin.
            for (int nLineIndex = 2; nLineIndex <= metrics.n; nLineIndex++) {
                i = CalcWrap(g, f, l, s);
                g.DrawString(s.Substring(0, i), f, Brushes.Black, origin.X - metrics.l2 + 1, origin.Y - metrics.h2 - metrics.n * 6.5F + 6.5F * nLineIndex + 0.7F, sfmtLeftBottom);
                s = s.Substring(i).Trim();
            }
            // The last line is only l5 − l8 wide so that it stops at the sender index box, and it
            // sits 7.2 mm below the h2 line.
            i = CalcWrap(g, f, metrics.l5 - metrics.l8, s);
            string t = s.Substring(0, i);
            g.DrawString(t, f, Brushes.Black, origin.X - metrics.l2 + 1, origin.Y - metrics.h2 + 7.2F, sfmtLeftBottom);
            s = s.Substring(i).Trim();
        }

        /// <summary>
        /// True for the Form119_new family: Form119_new, Kamchatka and Irkutsk. These share the
        /// newer page-1 layout, have no destination index box and have no bottom address line.
        /// </summary>
        private bool isForm119_newFamaly(EnvelopeSize envelope) {
            if (envelope == EnvelopeSize.Form119_new || envelope == EnvelopeSize.Form119_Kamch || envelope == EnvelopeSize.Form119_Irkutsk)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Draws the destination index box and, for ordinary envelopes with sender printing on, the
        /// sender index box. Each box has its caption above or below it. Print_Page centres the
        /// index digits in the same rectangles.
        /// </summary>
        private void DrawZipFrames(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            log.Debug("DrawZipFrames { ");
            if (!isForm119_newFamaly(metrics.envelope)) {
                // The destination box is l7 × h3 with its top-left at (origin.X + l3, origin.Y),
                // and its caption is centred on the box's top edge.
                g.DrawRectangle(m_PenAreaI, origin.X + metrics.l3, origin.Y, metrics.l7, metrics.h3);
                g.DrawString("Индекс места назначения", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l7 / 2, origin.Y, sfmtCenterBottom);
            }

            // The sender box is l8 × h4 and sits at the right end of the sender lines, from l5 −
            // l8 to l5, with its caption hanging below the h2 line.
            if (Settings.GetInstance().ADrawFrom && !m_okEnvelopeOrF119) {
                g.DrawRectangle(m_PenAreaI, origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2, metrics.l8, metrics.h4);
                g.DrawString("Индекс места отправления", m_FontSub, m_BrushArea, origin.X - metrics.l2 + metrics.l5 - metrics.l8 / 2, origin.Y - metrics.h2, sfmtCenterTop);
            }
            log.Debug("DrawZipFrames } ");
        }

        /// <summary>
        /// Reference point for every element: 10 mm from the left and 25 mm above the bottom edge
        /// H. All frame and text positions are offsets from it.
        /// </summary>
        private PointF CalculateOrigin(EnvelopeSize envelope, EnvelopeMetrics metrics) {
            PointF origin = new PointF(10, metrics.H - 25);

            // The parcel label's origin sits 7 mm lower than the common one.
            if (envelope == EnvelopeSize.FormJaF7p) {
                origin.Y += 7;
            }

            return origin;
        }

        /// <summary>
        /// Preview only. Fills a light grey backdrop twice the paper's size in millimetres, with
        /// the paper height along x and the width along y. DrawEnvelopePageBounds then paints the
        /// envelope sheet white over it.
        /// </summary>
        public void DrawPageBounds(IPrinter g) {
            Settings settings = Settings.GetInstance();

            if (!m_okRealPrinter && settings.AHighlightPage) {
                int clr = 240;
                Color semiTransBrush = Color.FromArgb(clr, clr, clr);
                using (Brush brush = new SolidBrush(semiTransBrush)) {
                    // Both sizes are doubled before conversion, so the grey spreads well past the
                    // sheet in both directions.
                    g.FillRectangle(brush, 0, 0,
                        PrinterOutToImage.HundredthsOfAnInchToMillimetr(g.PaperSize.Height * 2),
                        PrinterOutToImage.HundredthsOfAnInchToMillimetr(g.PaperSize.Width * 2)
                    );
                }
            }
        }

        /// <summary>
        /// Preview only, and run after the envelope is drawn. It outlines the printable area in red
        /// in untransformed page coordinates. It adds a red warning when the envelope paper is more
        /// than 1 hundredth of an inch larger than the printer's paper in either dimension.
        /// </summary>
        private void DrawPrintableArea(IPrinter g, EnvelopeMetrics metrics) {
            Settings settings = Settings.GetInstance();

            if (!m_okRealPrinter && settings.AHighlightPrintableArea) {
                // The transform is reset and not restored, which is why Print_Page calls this
                // last.
                g.ResetTransform();
                RectangleF ra = g.PrintableArea;

                float left = (float)PrinterOutToImage.InchToMillimetr(ra.Left);
                float top = (float)PrinterOutToImage.InchToMillimetr(ra.Top);
                float width = (float)PrinterOutToImage.InchToMillimetr(ra.Width);
                float height = (float)PrinterOutToImage.InchToMillimetr(ra.Height);

                // A near-zero width gives the thinnest line the device can draw.
                using (Pen pen = new Pen(Brushes.Red, 0.000001f)) {
                    g.DrawRectangle(pen, left, top, width, height);
                }
                RectangleF area = new RectangleF(left, top, width, height);
                if (log.IsDebugEnabled)
                    log.DebugFormat("check paper size: metrics.PaperSize({0},{1}), printer.PaperSize({2},{3})",
                        metrics.PaperSize.Width,
                        metrics.PaperSize.Height,
                        g.PaperSize.Width,
                        g.PaperSize.Height);
                // Example: envelope width 902 against printer width 827 gives 75 > 1, so the
                // warning is drawn centred in the printable area. It uses m_FontBold, so
                // CreateFonts must have run.
                if (metrics.PaperSize.Width - g.PaperSize.Width > 1 ||
                    metrics.PaperSize.Height - g.PaperSize.Height > 1) {
                    g.DrawString(
                        "ВНИМАНИЕ !!! Конверт слишком большой для выбранного принтера!", m_FontBold, Brushes.Red, area, sfmtCenterCenter);
                }
            }
        }

        /// <summary>
        /// Preview only. Paints the envelope sheet white under the current transform. Then, with
        /// the transform reset, it shades four bands around the printable area, each reaching 100
        /// mm past it.
        /// </summary>
        public void DrawEnvelopePageBounds(IPrinter g, EnvelopeMetrics metrics) {
            Settings settings = Settings.GetInstance();
            if (!m_okRealPrinter && settings.AHighlightPage) {
                // Width and height are swapped here too, with the paper height along x, to match
                // the sheet's landscape placement.
                g.FillRectangle(Brushes.White, 0, 0,
                    PrinterOutToImage.HundredthsOfAnInchToMillimetr(metrics.PaperSize.Height),
                    PrinterOutToImage.HundredthsOfAnInchToMillimetr(metrics.PaperSize.Width)
                );
            }

            // The bands mark paper the printer cannot reach.
            if (!m_okRealPrinter && settings.AHighlightPrintableArea) {
                int clr = 200;
                Color semiTransBrush = Color.FromArgb(clr, clr, clr);
                // The graphics state is saved before the reset and restored in finally, so later
                // drawing keeps the envelope transform even if shading fails.
                object state = g.SaveGraphicState();
                try {
                    g.ResetTransform();
                    RectangleF ra = g.PrintableArea;

                    float left = (float)PrinterOutToImage.InchToMillimetr(ra.Left);
                    float top = (float)PrinterOutToImage.InchToMillimetr(ra.Top);
                    float width = (float)PrinterOutToImage.InchToMillimetr(ra.Width);
                    float height = (float)PrinterOutToImage.InchToMillimetr(ra.Height);

                    using (Brush b = new SolidBrush(semiTransBrush)) {
                        // The bands overlap their neighbours by 1 mm (left − 1, top − 1, width +
                        // 2), so no gap shows at the corners.
                        g.FillRectangle(b, 0, 0, left, top + height + 100);
                        g.FillRectangle(b, left - 1, 0, left + width + 100, top);
                        g.FillRectangle(b, left + width, top - 1, 100, top + height + 100);
                        g.FillRectangle(b, left - 1, top + height, width + 2, 100);
                    }
                } finally {
                    g.RestoreGraphicState(state);
                }
            }
        }

        /// <summary>
        /// Draws an L × H outline of the current tile with a 0.1 mm black pen. Print_Page calls it
        /// only when tiling with APrintBorder. Casting to int drops fractional millimetres, so
        /// 162.5 becomes 162.
        /// </summary>
        private void DrawBorder(EnvelopeMetrics metrics, Settings settings, IPrinter g) {
            Point pointTopLeft = new Point(0, 0);
            Point pointTopRight = new Point((int)metrics.L, 0);
            Point pointDownLeft = new Point(0, (int)metrics.H);
            Point pointDownRight = new Point((int)metrics.L, (int)metrics.H);
            Pen pen = new Pen(Color.Black, 0.1f);
            g.DrawLine(pen, pointTopLeft, pointTopRight);
            g.DrawLine(pen, pointTopLeft, pointDownLeft);
            g.DrawLine(pen, pointDownLeft, pointDownRight);
            g.DrawLine(pen, pointTopRight, pointDownRight);

        }

        /// <summary>
        /// Clips drawing to the L × H envelope rectangle so one tile cannot spill into its
        /// neighbours. Print_Page calls ResetClip when it is done.
        /// </summary>
        private void SetGraphicsClip(EnvelopeMetrics metrics, IPrinter g) {
            Rectangle rectangle = new Rectangle(0, 0, (int)(metrics.L), (int)(metrics.H));
            g.Clip = new Region(rectangle);
        }

        /// <summary>
        /// Returns true when the address (front) side should be drawn. That is an odd page when
        /// both sides are printed, or odd-only mode. Otherwise ordinary envelopes still get the
        /// front and forms, letters and notifies get their back. Example: Form119, both sides, page
        /// 2 gives false.
        /// </summary>
        private bool UsualEnvelopeSide(Settings settings) {
            // Depends on m_PageNo, so it must be called after NextPage_GetData has advanced the
            // page.
            if (!(m_PageNo % 2 == 1 && m_allPage) && !(settings.APageOdd && !m_allPage))
                return !m_okEnvelopeOrF119;
            else
                return true;
        }

        /// <summary>
        /// Decides whether this page is turned 180°. It is never turned when AEvenOdd is off. When
        /// both sides are printed, odd pages are never turned. Two-page custom blanks and
        /// non-letter standard forms are turned on their second side. Letters and one-page blanks
        /// are never turned.
        /// </summary>
        private bool NeedFlip(Settings settings, EnvelopeMetrics metrics) {
            // Duplex handling is off, so every page prints upright.
            if (!settings.AEvenOdd)
                return false;
            bool okPrintBoth = settings.APageEven && settings.APageOdd;
            // Odd pages of a two-sided job are front sides and stay upright.
            if (m_PageNo % 2 != 0 && okPrintBoth) {
                return false;
            }
            // A custom blank is selected. Only two-page blanks flip, either in even-only mode or
            // on even pages when both sides are printed.
            if (GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIndex >= 0) {
                if (GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2) //двусторонний
                {
                    if ((settings.APageEven && !okPrintBoth) || (okPrintBoth && m_PageNo % 2 == 0))
                        return true;
                    else
                        return false;
                } else
                    return false;
            } else //стандартный конверт
            {
                // Standard forms flip only when placed on a fixed or ignored sheet size, that is
                // through ArrangeEnvelopeOnUnfoundPaperSize.
                if (!metrics.IsLetter()) {
                    return (settings.AFixSizeA4 || settings.AIgnoreSize)
                        && ((settings.APageEven && !okPrintBoth) || (okPrintBoth && m_PageNo % 2 == 0));
                }
            }
            return false;
        }

        /// <summary>
        /// After a tile is drawn, works out where the next one goes and returns whether one more
        /// fits. It tries the next slot in the row first. If the row is full, it moves to the start
        /// of the next row. The ref values carry the row and column state between calls in the
        /// tiling loop.
        /// </summary>
        bool CanPrintEnv(EnvelopeMetrics metrics, Settings settings, ref float diffX, ref float diffY, ref bool canPrintEnvX, ref bool canPrintEnvY) {
            // The sheet is used across its length: the usable width is the paper height less the
            // right margin, and the usable height is the paper width less the bottom margin.
            float printerWidth = PrinterOutToImage.HundredthsOfAnInchToMillimetr(m_Printer.PaperSize.Height) - settings.AMarginRight;
            float printerHeight = PrinterOutToImage.HundredthsOfAnInchToMillimetr(m_Printer.PaperSize.Width) - settings.AMarginBottom;

            // On a flipped real page, the usable height grows by the part of the offset above the
            // top margin, but only while the current tile still fits.
            bool okCondition = NeedFlip(settings, metrics);
            if (okCondition && m_okRealPrinter) {
                if (printerHeight > (m_ptfOffset.Y - settings.AMarginTop + metrics.L)) {
                    printerHeight += (m_ptfOffset.Y - settings.AMarginTop);
                }
            }

            // Current tile position. On a flipped real page X runs the other way, so the offset is
            // negated.
            float XDelta = okCondition && m_okRealPrinter ? -m_ptfOffset.X : m_ptfOffset.X;
            float YDelta = m_ptfOffset.Y;

            // The printable-area origin is added back, in millimetres, so the position is measured
            // from the physical sheet edge and not from the printable corner.
            if (m_okRealPrinter) {
                RectangleF area = m_Printer.PrintableArea;
                float printableTop = okCondition ? -area.Top : area.Top;
                float printableLeft = okCondition ? -area.Left : area.Left;

                XDelta += okCondition ? -25.4F * printableLeft : 25.4F * printableLeft;
                YDelta += okCondition ? 25.4F * printableTop : 25.4F * printableTop;
            }

            // Row still open: the next tile fits if the current position plus two tile widths
            // stays inside. Example: X 5, L 100, width 287 gives 205 < 287, so it fits and diffX =
            // 105.
            if (canPrintEnvX) {
                // For a flipped preview X decreases, so the check uses −(XDelta − 2L).
                canPrintEnvX = okCondition && !m_okRealPrinter ? printerWidth > -(XDelta - 2f * metrics.L) : printerWidth > XDelta + 2 * metrics.L;
                // The next tile starts one width after the current one. A zero step sends it back
                // to the left margin in CalculateOffset.
                diffX = canPrintEnvX ? Math.Abs(XDelta) + metrics.L : 0;

                // When the row is full, the next tile starts one height lower, and the vertical
                // room decides whether it fits.
                diffY = canPrintEnvX ? diffY : Math.Abs(YDelta) + metrics.H;
                canPrintEnvY = canPrintEnvX ? canPrintEnvY : printerHeight > YDelta + 2 * metrics.H;
            } else {
                // The row was closed by the previous call, so both directions are checked again
                // from the new row's first tile.
                canPrintEnvY = printerHeight > YDelta + 2 * metrics.H;
                canPrintEnvX = okCondition && !m_okRealPrinter ? printerWidth > -(XDelta - 2f * metrics.L) : printerWidth > XDelta + 2 * metrics.L;
                diffX = canPrintEnvX ? Math.Abs(XDelta) + metrics.L : diffX;
            }

            // The loop stops adding tiles only when neither direction has room.
            return canPrintEnvX || canPrintEnvY;
        }
        /// <summary>
        /// Entry point for one printed page. It reads the settings, sets the side and form flags,
        /// decides whether output is a real printer, and looks up the metrics. It then draws one
        /// envelope, or a sheet of tiles, and finally the preview overlays.
        /// </summary>
        public void Print_Page() {
            log.Debug("Print_Page {");
            Settings settings = Settings.GetInstance();

            m_PageOdd = settings.APageOdd;
            m_PageEven = settings.APageEven;

            EnvelopeSize envelope = settings.AEnvelopeSize;
            // Forms, letters and notifies swap the address fields and suppress the sender block in
            // the drawing code.
            m_okEnvelopeOrF119 = EnvelopeMetrics.IsForm119(envelope) ||
                GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIsLetter ||
                GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIsNotify;
            // Both-sides mode changes how pages map to records in NextPage_GetData and which side
            // UsualEnvelopeSide picks.
            m_allPage = settings.APageEven && settings.APageOdd;

            IPrinter g = m_Printer;

            // The setting forces real-printer behaviour. Otherwise the printer object's own answer
            // is used.
            if (settings.IsRealPrinter)
                m_okRealPrinter = true;
            else
                m_okRealPrinter = m_Printer.IsRealPrinter;
            EnvelopeMetrics metrics = Factory.Metrics(envelope);

            // The preview backdrop goes down first, so the envelope is drawn over it.
            DrawPageBounds(g);
            if (!settings.APrintSomeEnv) {
                // The 0 marks single-envelope mode: it advances m_PageNo and loads m_Data before
                // the side and flip checks read them.
                NextPage_GetData(0);
                // Default side choice, overridden below for custom blanks.
                bool usualEnvelopeSide = UsualEnvelopeSide(settings);
                // For custom blanks the side comes from the blank's page count and not from the
                // form flags.
                if (envelope == EnvelopeSize.CustomBlank) {

                    ICustomBlank currentBlank = GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentBlank;
                    // Two-page blank: when both sides are printed, odd pages get page 1; otherwise
                    // odd-only mode gets page 1 and even-only mode gets page 2.
                    if (currentBlank.Pages.Count == 2)//двусторонний
                    {
                        if (m_allPage) {
                            usualEnvelopeSide = (m_PageNo % 2) == 1;
                        } else {
                            // This expression equals !m_PageEven.
                            usualEnvelopeSide = (m_PageEven ? 0 : 1) == 1;
                        }
                    } else //односторонний
                        usualEnvelopeSide = true;

                }
                // The offset must be set before drawing, because ArrangeEnvelope reads it. A
                // single envelope has no tiling step, hence the zeros.
                CalculateOffset(metrics, 0, 0);
                Print_Page(envelope, metrics, g, settings, usualEnvelopeSide);
            } else {
                // Tiling path: the loop overload handles data, offsets and side for each tile.
                Print_Page(envelope, metrics, g, settings);
            }
            // Runs last because it resets the transform.
            DrawPrintableArea(g, metrics);

            log.Debug("Print_Page }");
        }

        /// <summary>
        /// Call once before printing. In reversed mode it stores record count modulo 4 as the
        /// record index at which the tiling loop ends a sheet. With 10 records it is 2. A remainder
        /// of 0 never matches the reversed branch's return value, which is at least 1.
        /// </summary>
        public void PrepareForReversedAndPrintSomeEnv() {
            Settings settings = Settings.GetInstance();

            if (settings.APrintReversed) {
                printReversedForFirstPage = m_DataArr.Length % 4;
            }
        }

        /// <summary>
        /// Fills one sheet with as many tiles as fit, each with its own record. It advances
        /// m_PageNo once per sheet and then loops: reset transform, take the next record, choose
        /// the side, offset by the step, draw, and ask CanPrintEnv for the next slot. It stops when
        /// the records run out or there is no room.
        /// </summary>
        private void Print_Page(EnvelopeSize envelope, EnvelopeMetrics metrics, IPrinter g, Settings settings) {
            int countEnvOnPage = 0;
            float diffX = 0, diffY = 0;
            bool canPrintEnvX = true, canPrintEnvY = true, fNeedNextEnv = true;
            bool isLastCopyOfEnv = true;
            int currentValueDataArr = 1;
            // One page per sheet. NextPage_GetData gets tile numbers of 1 and up, so it does not
            // advance the page itself.
            m_PageNo++;
            do {
                countEnvOnPage++;
                // Each tile starts from an identity transform, because ArrangeEnvelope adds its
                // own moves on top of whatever is set.
                g.ResetTransform();
                // Returns the record index, which the stop tests below use.
                currentValueDataArr = NextPage_GetData(countEnvOnPage);

                bool usualEnvelopeSide = UsualEnvelopeSide(settings);

                // The offset takes the step worked out after the previous tile. For the first tile
                // both steps are 0, so the margins apply.
                CalculateOffset(metrics, diffX, diffY);
                Print_Page(envelope, metrics, g, settings, usualEnvelopeSide);

                // Also updates the steps and the row and column flags for the next pass.
                fNeedNextEnv = CanPrintEnv(metrics, settings, ref diffX, ref diffY, ref canPrintEnvX, ref canPrintEnvY);

                // m is the number of sheets already printed before this one. With two-sided forms,
                // both pages of a pair share records: pages 1 and 2 give 0, pages 3 and 4 give 1.
                int m = (EnvelopeMetrics.HasSecondPage(envelope) && m_allPage) ? (m_PageNo % 2 == 0 ? (m_PageNo - 1) / 2 : m_PageNo / 2) : (m_PageNo - 1);
                // True while records remain after this tile. Example: 10 records, 4 per sheet,
                // third sheet, tile 2: 10 > 4 × 2 + 2 is false, so the loop stops.
                isLastCopyOfEnv = m_DataArr.Length > m_CountEnvOnPage * m + countEnvOnPage;
                // In reversed tiling the sequential counter decides instead. The sheet continues
                // while it is below the record count.
                if (!isLastCopyOfEnv && settings.APrintReversed && settings.APrintSomeEnv && currentValueDataArr < m_DataArr.Length)
                    isLastCopyOfEnv = true;
                // The first reversed sheet holds only the remainder records. Example: 10 records
                // give 2 tiles, and later sheets take 4.
                if (settings.APrintReversed && currentValueDataArr == printReversedForFirstPage)
                    fNeedNextEnv = false;

            } while (isLastCopyOfEnv && fNeedNextEnv != false);
            // Keeps the largest tile count seen, so the index formulas for later sheets use the
            // full sheet capacity.
            m_CountEnvOnPage = countEnvOnPage > m_CountEnvOnPage ? countEnvOnPage : m_CountEnvOnPage;
        }

        /// <summary>
        /// Draws one envelope at the current offset, in a fixed order: placement, clip, fonts,
        /// origin, caption widths, preview bounds, logo and text, frames, index, sender,
        /// destination, form parts, custom blank, then clip reset and border. Later items are drawn
        /// over earlier ones.
        /// </summary>
        public void Print_Page(EnvelopeSize envelope, EnvelopeMetrics metrics, IPrinter g, Settings settings, bool usual_Envelope_side) {
            bool isUa = envelope == EnvelopeSize.Form119_ua;
            bool isCustomBlank = envelope == EnvelopeSize.CustomBlank;

            // Sets the surface transform from m_ptfOffset, so CalculateOffset must already have
            // run.
            ArrangeEnvelope(envelope);

            // Tiles are clipped to their own rectangle.
            if (settings.APrintSomeEnv)
                SetGraphicsClip(metrics, g);

            // Fonts depend on the size's metrics and are rebuilt for every envelope.
            CreateFonts(metrics);

            // Every position below is an offset from this origin.
            PointF origin = CalculateOrigin(envelope, metrics);

            // Caption widths measured in the caption font. The frame and address methods start
            // lines and text after these widths.
            FontTextWidth wid = new FontTextWidth(g, m_FontArea);

            // Preview backdrop and printable-area shading are drawn before the envelope content.
            DrawEnvelopePageBounds(g, metrics);
            // Custom blanks draw their extras later, over their background.
            if (!isCustomBlank)
                DrawExtraItems(origin, g, metrics, envelope);

            // Frames go only on the address side, and only in preview or when ADrawFrames is set.
            // The Ukrainian form and custom blanks draw their own frames.
            if (usual_Envelope_side) {
                if (!m_okRealPrinter || settings.ADrawFrames) {
                    if (!isUa && !isCustomBlank)
                        DrawCommonFrames(origin, g, metrics, envelope, wid);
                }
            }
            // Index text: notify mode uses NotifyIndexFrom for forms, other forms use FromIndex,
            // and envelopes always use ToIndex.
            string ms = string.Empty;
            // The same choice decides both the large digits and the index box text.
            if (FormEnvelopeData.isNotify)
                ms = Convert.ToString(m_okEnvelopeOrF119 ? m_Data.NotifyIndexFrom : m_Data.ToIndex);
            else
                ms = Convert.ToString(m_okEnvelopeOrF119 ? m_Data.FromIndex : m_Data.ToIndex);

            // The large digits start at origin + (10, 4), the same grid as the dotted stencils
            // from DrawZipDottedFrames.
            if (usual_Envelope_side && settings.ADrawBigDigits && !string.IsNullOrEmpty(ms) && !isUa && !isCustomBlank)
                DrawBigDigits(g, origin.X + 10, origin.Y + 4, ms);

            // The sender block is drawn only for ordinary envelopes when ADrawFrom is set, and on
            // both sides of the sheet.
            if (settings.ADrawFrom && !m_okEnvelopeOrF119 && !isUa && !isCustomBlank) {
                DrawSourceAddress(origin, g, metrics, wid);
                if (envelope != EnvelopeSize.FormJaF7p) {
                    RectangleF area = new RectangleF(
                        origin.X - metrics.l2 + metrics.l5 - metrics.l8,
                        origin.Y - metrics.h2,
                        metrics.l8,
                        metrics.h4);

                    // The sender index is centred at the bottom of the same l8 × h4 box
                    // DrawZipFrames draws. The parcel label has no such box.
                    g.DrawString(FormEnvelopeData.isNotify ? m_Data.NotifyIndexFrom : m_Data.FromIndex, m_Font, Brushes.Black, area, sfmtCenterBottom);
                }
            }
            // Destination text goes on the address side only.
            if (usual_Envelope_side && !isUa && !isCustomBlank) {
                DrawDestinationAddress(origin, g, metrics, wid);
            }
            // The index is centred in the l7 × h3 destination box. Forms without that box are
            // excluded.
            if (usual_Envelope_side && envelope != EnvelopeSize.FormJaF7p && !isForm119_newFamaly(metrics.envelope) && !isUa && !isCustomBlank) {
                RectangleF area = new RectangleF(origin.X + metrics.l3, origin.Y, metrics.l7, metrics.h3);
                g.DrawString(ms, m_FontIndex, Brushes.Black, area, sfmtCenterCenter);
            }
            // The Ukrainian form handles its own sides and content.
            if (envelope == EnvelopeSize.Form119_ua) {
                DrawJaUA(origin, g, metrics);
            }
            // Custom blank: background, then the logo and text block, then the blank's fields,
            // each over the previous layer. Page 1 is the usual side and page 2 the other.
            if (isCustomBlank) {
                GALRIRIX.PrintEnvelope.CustomBlank.Manager blankManager = GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance;
                int indexPage = usual_Envelope_side ? 1 : 2;
                // Drawn after the common content, so the blank's background covers anything drawn
                // before it at the same spot.
                blankManager.DrawBackground(g, indexPage, blankManager.Blanks);
                // Called here instead of earlier so that the logo and text sit on top of the
                // background.
                DrawExtraItems(origin, g, metrics, envelope);

                // The last argument is true on a real printer or when field areas are not to be
                // shown.
                blankManager.Draw(g, indexPage, m_Data, m_okRealPrinter || !settings.AShowFieldsArea, blankManager.Blanks);
            }
            // Form back pages and front frames depend on the page side inside this call.
            if (m_okEnvelopeOrF119 && !isUa && !isCustomBlank)
                DrawJaF119ExtraDetails(origin, g, metrics);

            // Parcel label frames follow the same preview or ADrawFrames rule as the common
            // frames.
            if (envelope == EnvelopeSize.FormJaF7p) {
                if (!m_okRealPrinter || settings.ADrawFrames) {
                    DrawJaF7Frames(origin, g, metrics);
                }
            }

            // The clip is reset before the border, because the border lies on the clip edge and
            // would otherwise be partly cut off.
            g.ResetClip();
            // The tile outline is drawn only when tiling with APrintBorder.
            if (settings.APrintSomeEnv && settings.APrintBorder)
                DrawBorder(metrics, settings, g);
        }

        /// <summary>
        /// Draws the pre-printed parts of an envelope front: the row of solid bars, the dotted
        /// digit stencils, the stamp corner and index boxes (not on the parcel label), the
        /// destination lines, and the sender lines when enabled. Black is used when ADrawFrames is
        /// set and grey otherwise.
        /// </summary>
        private void DrawCommonFrames(PointF origin, IPrinter g, EnvelopeMetrics metrics, EnvelopeSize envelope, FontTextWidth wid) {
            log.Debug("DrawCommonFrames { ");
            Brush greyBrush = Settings.GetInstance().ADrawFrames ? Brushes.Black : Brushes.Gray;
            // A 7 × 1 mm bar 3 mm below the origin, under the first bar of the row drawn next.
            g.FillRectangle(greyBrush, origin.X, origin.Y + 3, 7, 1);
            // Seven 7 × 2 mm bars 9 mm apart along the origin line, the same spacing as the digit
            // stencils.
            for (int i = 0; i < 7; i++) {
                g.FillRectangle(greyBrush, origin.X + i * 9, origin.Y, 7, 2);
            }

            // The stencil cells start at origin.X + 10 and line up with the second bar onward.
            DrawZipDottedFrames(greyBrush, origin, g, metrics);

            // The parcel label has its own stamp box and no index boxes, drawn in DrawJaF7Frames.
            if (envelope != EnvelopeSize.FormJaF7p)
                DrawPostMarkFrame(origin, g, metrics);
            if (envelope != EnvelopeSize.FormJaF7p)
                DrawZipFrames(origin, g, metrics);
            DrawDestinationAddressFrame(origin, g, metrics, wid);
            // The sender frame appears only when sender printing is on and the item is an ordinary
            // envelope.
            if (Settings.GetInstance().ADrawFrom && !m_okEnvelopeOrF119) {
                DrawSourceAddressFrame(origin, g, metrics, wid);
            }

            log.Debug("DrawCommonFrames } ");
        }

        /// <summary>
        /// Draws the logo and the optional text block. The logo appears only on envelopes, not on
        /// forms or the parcel label. With a custom blank selected, it is also skipped for notify
        /// blanks.
        /// </summary>
        private void DrawExtraItems(PointF origin, IPrinter g, EnvelopeMetrics metrics, EnvelopeSize envelope) {
            Settings settings = Settings.GetInstance();

            bool logo = settings.ADrawLogo;
            string logoFilename = settings.ALogoFilename;
            // Only for items that are neither a Form119 nor the parcel label.
            if (logo && !metrics.IsForm119() && envelope != EnvelopeSize.FormJaF7p) {
                // CurrentIndex < 0 means no custom blank is selected.
                if (GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIndex < 0 || !GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIsNotify) {
                    DrawLogo(origin.X, origin.Y, envelope, logoFilename);
                }
            }

            // The text block's bottom-left corner is at the origin.
            if (GALRIRIXText) DrawRussianITText(g, metrics, origin.X, origin.Y, envelope);
        }

        /// <summary>
        /// Draws the form-specific parts. Page-1 frames go on odd pages (both-sides mode) or in
        /// odd-only mode. The page-2 content goes on even pages or in even-only mode, chosen by the
        /// form variant.
        /// </summary>
        private void DrawJaF119ExtraDetails(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            Settings settings = Settings.GetInstance();
            // Page-1 parts are only frames, so they are skipped on a real printer without
            // ADrawFrames.
            if ((m_PageNo % 2 == 1 && m_allPage) || (m_PageOdd && !m_allPage)) {
                if (!m_okRealPrinter || settings.ADrawFrames) {
                    DrawJaF119Page1Frames(origin, g, metrics);
                }
            }
            // Page-2 methods also print the recipient data, so they run even when frames are off.
            if ((m_PageNo % 2 == 0 && m_allPage) || (m_PageEven && !m_allPage)) {
                // The variant comes from Settings.AEnvelopeSize, not from metrics.envelope. Any
                // other size goes to DrawJaF119Page2, which passes Form119_new on to its own
                // method.
                switch (Settings.GetInstance().AEnvelopeSize) {
                    case EnvelopeSize.Form119_Kamch: SafeDrawJaF119KamchatkaPage2(origin, g, metrics); break;
                    case EnvelopeSize.Form119_Irkutsk: SafeDrawJaF119IrkutskPage2(origin, g, metrics); break;
                    default: DrawJaF119Page2(origin, g, metrics); break;
                }

            }
        }

        /// <summary>
        /// Back page of Form119_new. When frames are on it draws the glue strip, the thick 125 × 45
        /// mm sender box with rows 7.1 mm apart, the number cells, the receipt lines, the stamp
        /// boxes and the signature line. It always prints the recipient name, the address with any
        /// note, and the index into fixed spots.
        /// </summary>
        private void SafeDrawJaF119NewPage2(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            float left = origin.X + 4;
            float top = origin.Y - metrics.h1;
            float bottom = origin.Y + 20;

            // sbx and sby are the top-left of the thick box, 68.5 mm above the origin.
            float sbx = left + 5;
            float sby = origin.Y - 68.50F;
            // srx is where the six index cells begin, 11 mm inside the box.
            float srx = sbx + 11;

            string s;
            // Frame drawing is optional; the data below is printed either way.
            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                g.DrawLine(m_PenThick, left, top, left, bottom);
                g.DrawRectangle(m_PenThick, sbx, sby, 125, 45);

                g.DrawString("Обведённое жирной чертой заполняется отправителем",
                    m_FontArea, m_BrushArea, sbx + 38, sby - 5, sfmtCenterTop);

                using (Font f = new Font(_FontFamilyArea, 3.5F, FontStyle.Italic, GraphicsUnit.Millimeter, m_FontArea.GdiCharSet, true)) {
                    float a = left;
                    float b = (bottom - top) / 2;

                    // The state is saved so that the 180° turn used for the vertical caption does
                    // not affect later drawing.
                    object st = g.SaveGraphicState();

                    // After the turn, drawing at (−a, −b) is rotated onto (a, b), and the vertical
                    // text reads upward.
                    g.RotateTransformNotAppend(180);
                    StringFormat stf = new StringFormat(StringFormatFlags.DirectionVertical);
                    stf.Alignment = StringAlignment.Center;
                    g.DrawString("Место для клея", f, m_BrushArea, -a, -b, stf);

                    // Restoring here puts back the transform from before the turn.
                    g.RestoreGraphicState(st);
                }

                using (Font f = new Font(_FontFamilyArea, 2.7F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                    g.DrawString("ф.119", f, m_BrushArea,
                        origin.X + metrics.l3 + metrics.l4 + 10, origin.Y - metrics.h2 - 26.50F, sfmtCenterTop);
                }
                // Row spacing inside the box. The rows fall at sby + 14.1, 21.2, 28.3, 35.4 and
                // 42.5, all within its 45 mm height.
                float dfb = 7.1F;
                using (Font fntArea = new Font(_FontFamilyArea, metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point)) {
                    using (Font fntSub = new Font(_FontFamilyArea, 2.5F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                        top = sby + 7;
                        g.DrawLine(m_PenArea, sbx + 2, sby + 7, sbx + 45, sby + 7);
                        g.DrawString("(вид и категория отправления)", fntSub, m_BrushArea, sbx + 23, sby + 7, sfmtCenterTop);
                        g.DrawString("за №", fntArea, m_BrushArea, sbx + 45.50F, sby + 7, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 54.75F, sby + 8, sbx + 125, sby + 8);

                        int i; float x;
                        // Fourteen cell dividers 5 mm apart, from sbx + 120 back to sbx + 55, each
                        // 8 mm tall from the box top.
                        for (i = 1; i <= 14; i++) {
                            x = sbx + 125 - 5 * i;
                            g.DrawLine(m_PenArea, x, sby, x, sby + 8);
                        }


                        // First row: declared value, amount and kopecks, each written on its own
                        // underline.
                        bottom = top + dfb;
                        g.DrawString("объявленная ценность на", fntArea, m_BrushArea, sbx + 2, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 36, bottom, sbx + 54, bottom);
                        g.DrawString("руб. Сумма", fntArea, m_BrushArea, sbx + 55, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 71, bottom, sbx + 95, bottom);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + 95.50F, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 104, bottom, sbx + 114, bottom);
                        g.DrawString("коп.", fntArea, m_BrushArea, sbx + 114, bottom, sfmtLeftBottom);

                        // Second row: cash on delivery.
                        float bottom100 = bottom + dfb;
                        g.DrawString("наложенный платеж на", fntArea, m_BrushArea, sbx + 2, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 34, bottom100, sbx + 54, bottom100);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + 55, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 61, bottom100, sbx + 71, bottom100);
                        g.DrawString("коп.", fntArea, m_BrushArea, sbx + 72, bottom100, sfmtLeftBottom);

                        float ffb = bottom100 + dfb;
                        g.DrawString("наименование адресата", fntArea, m_BrushArea, sbx + 2, ffb, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 35, ffb, sbx + 123, ffb);

                        float dffb = ffb + dfb;
                        g.DrawString("адрес", fntArea, m_BrushArea, sbx + 2, dffb, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, srx, dffb, sbx + 123, dffb);

                        // Six index cells, each 5 mm wide and 6 mm tall, sitting on the address
                        // line from srx to srx + 30. The index digits are centred in them below.
                        g.DrawLine(m_PenArea, srx, dffb - 6, srx + 30, dffb - 6);
                        for (i = 0; i <= 6; i++) {
                            x = srx + 5 * i;
                            g.DrawLine(m_PenArea, x, dffb - 6, x, dffb);
                        }

                        float b = dffb + dfb;
                        g.DrawLine(m_PenArea, sbx + 2, b, sbx + 123, b);

                        // The receipt and stamp section is shifted 6 mm right of the origin.
                        float dxltr = 6F;
                        g.DrawString("Вручен, оплачен \"", fntArea, m_BrushArea,
                            origin.X + 3 + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 28 + dxltr, origin.Y - 16F, origin.X + 34 + dxltr, origin.Y - 16F);
                        g.DrawString("\"", fntArea, m_BrushArea, origin.X + 34.5F + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 36 + dxltr, origin.Y - 16F, origin.X + 58 + dxltr, origin.Y - 16F);
                        g.DrawString("20", fntArea, m_BrushArea, origin.X + 58.50F + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 62 + dxltr, origin.Y - 16F, origin.X + 66 + dxltr, origin.Y - 16F);
                        g.DrawString("г.", fntArea, m_BrushArea, origin.X + 66.50F + dxltr, origin.Y - 16F, sfmtLeftBottom);

                        g.DrawString("лично", fntArea, m_BrushArea, origin.X + 86 + dxltr, origin.Y - 18.50F, sfmtCenterBottom);
                        g.DrawLine(m_PenArea, origin.X + 75 + dxltr, origin.Y - 18.50F, origin.X + 97 + dxltr, origin.Y - 18.50F);
                        g.DrawString("по доверенности", fntArea, m_BrushArea, origin.X + 86 + dxltr, origin.Y - 18.50F, sfmtCenterTop);

                        g.DrawLine(m_PenArea, origin.X + 102 + dxltr, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4 + dxltr + 5, origin.Y - 16F);
                        g.DrawString("(кому)", fntSub, m_BrushArea, origin.X + 115 + dxltr, origin.Y - 16F, sfmtCenterTop);
                        // Line spacing of the three-line stamp captions.
                        float sze = 3.0F;
                        // 25 mm stamp boxes centred half a millimetre above the origin, one on the
                        // left and one 100 mm to the right.
                        DrawStampBox(g, origin.X + 15.5F + dxltr, origin.Y - 0.5F);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("назначения отправления)", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F + sze * 2, sfmtCenterTop);

                        DrawStampBox(g, origin.X + 15.5F + dxltr + 100F, origin.Y - 0.50F);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("оформления уведомления)", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F + sze * 2, sfmtCenterTop);


                        g.DrawLine(m_PenArea, origin.X + 33 + dxltr, origin.Y + 15, origin.X + 33 + dxltr + 65, origin.Y + 15);
                        g.DrawString("(подпись руководителя объекта почтовой связи)", fntSub, m_BrushArea,
                            origin.X + 3 + (metrics.l3 + metrics.l4) / 2 + dxltr, origin.Y + 15, sfmtCenterTop);
                    }
                }
            }

            // Recipient data is printed whether or not frames were drawn.
            s = m_Data.ToName.Trim();
            // Only the "\r\n" pair becomes a space; a lone '\r' or '\n' stays, and CalcWrap treats
            // it as a break point.
            s = s.Replace(Separators, " ");
            float xContentBegin, xContentEnd;
            Font fContent; float WidthTextContent; float FontSizeTextContent; int CountCharInWrap;
            /* (1-я строка) */ {
                SizeF m = g.MeasureString("наименование адресата", m_FontArea);
                xContentBegin = m.Width;
                xContentEnd = metrics.l3 + metrics.l4 - 9;
                fContent = m_Font;
                {
                    // The name shrinks 1 pt at a time from PositionsFont2 until it fits between
                    // the caption width and l3 + l4 − 9, stopping at 7 pt. It is drawn on one
                    // line, clipped by nothing.
                    SizeF sx = g.MeasureString(s, fContent); WidthTextContent = sx.Width; FontSizeTextContent = metrics.PositionsFont2;
                    // Each pass makes a new Font and measures the whole name again.
                    while (WidthTextContent > xContentEnd - xContentBegin && FontSizeTextContent > 7) {
                        FontSizeTextContent--;
                        fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Regular, GraphicsUnit.Point);
                        SizeF sy = g.MeasureString(s, fContent);
                        WidthTextContent = sy.Width;
                    }

                    // The name's bottom is at sby + 28.5, just below the row line at sby + 28.3.
                    g.DrawString(s, fContent, Brushes.Black, sbx + 35, origin.Y - 68.50F + 28.50F, sfmtLeftBottom);
                    s = m_Data.ToAddr.Trim();
                    s = s.Replace(Separators, " ");
                    // s2 is the address length plus 1 for the "(" and drops by each line's
                    // character count. It shows whether the printed text reached into the note, so
                    // the closing ")" is added only then.
                    int s2 = s.Length + 1;
                    // A non-empty note is appended in parentheses. The ")" is added only on the
                    // line where the note ends up.
                    if (m_Data.NoteForAddress.Trim() != "") {
                        s = s + "(" + m_Data.NoteForAddress.Trim();
                    }
                    xContentBegin = 44.5F;
                    xContentEnd = metrics.l3 + metrics.l4 - 10;
                    fContent = m_FontBold;
                    {
                        SizeF sz = g.MeasureString(s, fContent);
                        WidthTextContent = sz.Width;
                        FontSizeTextContent = metrics.PositionsFont2;
                        // Budget for two lines: l3 + l4 − 10 twice, less the 44.5 mm reserved
                        // before the first line.
                        while (WidthTextContent > xContentEnd * 2 - xContentBegin && FontSizeTextContent > 7) {
                            FontSizeTextContent--;
                            fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Bold, GraphicsUnit.Point);
                            WidthTextContent = g.MeasureString(s, fContent).Width;
                        }
                        // The first line is shorter because it starts after the caption and the
                        // index cells.
                        CountCharInWrap = CalcWrap(g, fContent, xContentEnd - xContentBegin, s);
                        s2 = s2 - CountCharInWrap;
                        // If everything, the note included, fits on the first line, the ")" is
                        // added and counted so the Substring keeps it.
                        if (CountCharInWrap == s.Length && m_Data.NoteForAddress.Trim() != "") {
                            s += ")";
                            CountCharInWrap++;
                        }

                        g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, origin.X + 50.50F, origin.Y - 68.50F + 35.50F, sfmtLeftBottom);
                        s = s.Substring(CountCharInWrap);
                        s = s.Replace(Separators, " ");
                        // Second line: full width, starting 10 mm from the origin.
                        if (s != "") {
                            CountCharInWrap = CalcWrap(g, fContent, xContentEnd, s);
                            s2 = s2 - CountCharInWrap;
                            s = s.Substring(0, CountCharInWrap);
                            if (m_Data.NoteForAddress.Trim() != "" && s2 < 0) {
                                s += ")";
                            }
                            g.DrawString(s, fContent, Brushes.Black, origin.X + 10, origin.Y - 68.50F + 42.50F, sfmtLeftBottom);
                        }

                        // Index characters go one per 5 mm cell, centred at srx + 5i + 2.5, with
                        // their bottoms 0.4 mm above the address line. Characters past the sixth
                        // run beyond the cells.
                        s = m_Data.ToIndex;
                        for (int i = 0; i <= s.Length - 1; i++) {
                            float x = srx + 5 * i + 2.5F;
                            g.DrawString(s.Substring(i, 1), m_Font, Brushes.Black, x, origin.Y - 68.50F + 35, sfmtCenterBottom);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Back page of the Irkutsk form. Same frame and data pattern as SafeDrawJaF119NewPage2,
        /// but with tighter 5.8 mm rows, an extra "from / sent" row with place and date captions,
        /// and index cells spanning the full address row.
        /// </summary>
        private void SafeDrawJaF119IrkutskPage2(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            float left = origin.X + 4;
            float top = origin.Y - metrics.h1;
            float bottom = origin.Y + 20;

            float sbx = left + 5;
            float sby = origin.Y - 68.50F;
            float srx = sbx + 11;

            string s;
            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                g.DrawLine(m_PenThick, left, top, left, bottom);
                g.DrawRectangle(m_PenThick, sbx, sby, 125, 45);

                g.DrawString("Обведённое жирной чертой заполняется отправителем",
                    m_FontArea, m_BrushArea, sbx + 38, sby - 5, sfmtCenterTop);

                using (Font f = new Font(_FontFamilyArea, 3.5F, FontStyle.Italic, GraphicsUnit.Millimeter, m_FontArea.GdiCharSet, true)) {
                    float a = left;
                    float b = (bottom - top) / 2;

                    object st = g.SaveGraphicState();

                    g.RotateTransformNotAppend(180);
                    StringFormat stf = new StringFormat(StringFormatFlags.DirectionVertical);
                    stf.Alignment = StringAlignment.Center;
                    g.DrawString("Место для клея", f, m_BrushArea, -a, -b, stf);

                    g.RestoreGraphicState(st);
                }

                using (Font f = new Font(_FontFamilyArea, 2.7F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                    g.DrawString("ф.119", f, m_BrushArea,
                        origin.X + metrics.l3 + metrics.l4 + 10, origin.Y - metrics.h2 - 26.50F, sfmtCenterTop);
                }
                // Rows fall at sby + 12.8, 18.6, 24.4, 30.2, 36.0 and 41.8.
                float dfb = 5.8F;
                using (Font fntArea = new Font(_FontFamilyArea, metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point)) {
                    using (Font fntSub = new Font(_FontFamilyArea, 2.5F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                        top = sby + 7;
                        g.DrawLine(m_PenArea, sbx + 2, sby + 7, sbx + 45, sby + 7);
                        g.DrawString("(вид и категория отправления)", fntSub, m_BrushArea, sbx + 23, sby + 7, sfmtCenterTop);
                        g.DrawString("за №", fntArea, m_BrushArea, sbx + 45.50F, sby + 7, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 54.75F, sby + 8, sbx + 125, sby + 8);

                        int i; float x;
                        for (i = 1; i <= 14; i++) {
                            x = sbx + 125 - 5 * i;
                            g.DrawLine(m_PenArea, x, sby, x, sby + 8);
                        }


                        // Extra first row: a place line after "из" and a date line after ",
                        // отправленное", each with a small caption hanging below.
                        bottom = top + dfb;
                        g.DrawString("из", fntArea, m_BrushArea, sbx + 2, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 5, bottom, sbx + 71, bottom);
                        g.DrawString(", отправленное", fntArea, m_BrushArea, sbx + 71, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 71 + 20, bottom, sbx + 123, bottom);

                        // The captions hang 0.6 mm under the line, centred over the place and date
                        // parts.
                        g.DrawString("(место подачи)", fntSub, m_BrushArea, sbx + 23 + 15, bottom + 0.6F, sfmtCenterTop);
                        g.DrawString("(число, месяц, год)", fntSub, m_BrushArea, sbx + 95.50F + 15, bottom + 0.6F, sfmtCenterTop);

                        // The declared value row moves down one step to make room for the extra
                        // row.
                        bottom = top + dfb + dfb;
                        g.DrawString("объявленная ценность на", fntArea, m_BrushArea, sbx + 2, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 36, bottom, sbx + 54, bottom);
                        g.DrawString("руб. Сумма", fntArea, m_BrushArea, sbx + 55, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 71, bottom, sbx + 95, bottom);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + 95.50F, bottom, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 104, bottom, sbx + 114, bottom);
                        g.DrawString("коп.", fntArea, m_BrushArea, sbx + 114, bottom, sfmtLeftBottom);

                        float bottom100 = bottom + dfb;
                        g.DrawString("наложенный платед на", fntArea, m_BrushArea, sbx + 2, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 34, bottom100, sbx + 54, bottom100);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + 55, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 61, bottom100, sbx + 71, bottom100);
                        g.DrawString("коп.", fntArea, m_BrushArea, sbx + 72, bottom100, sfmtLeftBottom);

                        // The name line starts at srx, the same x as the address line and the
                        // index cells.
                        float ffb = bottom100 + dfb;
                        g.DrawString("наименование адресата", fntArea, m_BrushArea, sbx + 2, ffb, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, srx, ffb, sbx + 123, ffb);

                        float dffb = ffb + dfb;
                        g.DrawString("адрес", fntArea, m_BrushArea, sbx + 2, dffb, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, srx, dffb, sbx + 123, dffb);

                        // Six cells from srx to srx + 30, running from the name line (ffb) down to
                        // the address line (dffb), a full 5.8 mm row tall.
                        for (i = 0; i <= 6; i++) {
                            x = srx + 5 * i;
                            g.DrawLine(m_PenArea, x, ffb, x, dffb);
                        }

                        float b = dffb + dfb;
                        g.DrawLine(m_PenArea, sbx + 2, b, sbx + 123, b);

                        float dxltr = 6F;
                        g.DrawString("Вручен, оплачен \"", fntArea, m_BrushArea,
                            origin.X + 3 + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 28 + dxltr, origin.Y - 16F, origin.X + 34 + dxltr, origin.Y - 16F);
                        g.DrawString("\"", fntArea, m_BrushArea, origin.X + 34.5F + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 36 + dxltr, origin.Y - 16F, origin.X + 58 + dxltr, origin.Y - 16F);
                        g.DrawString("20", fntArea, m_BrushArea, origin.X + 58.50F + dxltr, origin.Y - 16F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 62 + dxltr, origin.Y - 16F, origin.X + 66 + dxltr, origin.Y - 16F);
                        g.DrawString("г.", fntArea, m_BrushArea, origin.X + 66.50F + dxltr, origin.Y - 16F, sfmtLeftBottom);

                        g.DrawString("лично", fntArea, m_BrushArea, origin.X + 86 + dxltr, origin.Y - 18.50F, sfmtCenterBottom);
                        g.DrawLine(m_PenArea, origin.X + 75 + dxltr, origin.Y - 18.50F, origin.X + 97 + dxltr, origin.Y - 18.50F);
                        g.DrawString("по доверенности", fntArea, m_BrushArea, origin.X + 86 + dxltr, origin.Y - 18.50F, sfmtCenterTop);

                        g.DrawLine(m_PenArea, origin.X + 102 + dxltr, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4 + dxltr + 5, origin.Y - 16F);
                        g.DrawString("(кому)", fntSub, m_BrushArea, origin.X + 115 + dxltr, origin.Y - 16F, sfmtCenterTop);
                        float sze = 3.0F;
                        DrawStampBox(g, origin.X + 15.5F + dxltr, origin.Y - 0.5F);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("назначения отправления)", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12F + 0.5F + sze * 2, sfmtCenterTop);

                        DrawStampBox(g, origin.X + 15.5F + dxltr + 100F, origin.Y - 0.50F);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("оформления уведомления)", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12F + 0.5F + sze * 2, sfmtCenterTop);


                        g.DrawLine(m_PenArea, origin.X + 33 + dxltr, origin.Y + 15, origin.X + 33 + dxltr + 65, origin.Y + 15);
                        g.DrawString("(подпись руководителя объекта почтовой связи)", fntSub, m_BrushArea,
                            origin.X + 3 + (metrics.l3 + metrics.l4) / 2 + dxltr, origin.Y + 15, sfmtCenterTop);
                    }
                }
            }

            // Data placement mirrors the 2008 form but is moved to fit the tighter rows. The name
            // bottom is at sby + 31, the address lines at sby + 37 and sby + 41.8, and the index
            // at sby + 36, the address line.
            s = m_Data.ToName.Trim();
            s = s.Replace(Separators, " ");
            float xContentBegin, xContentEnd;
            Font fContent; float WidthTextContent; float FontSizeTextContent; int CountCharInWrap;
            /* (1-я строка) */ {
                SizeF m = g.MeasureString("наименование адресата", m_FontArea);
                xContentBegin = m.Width;
                xContentEnd = metrics.l3 + metrics.l4 - 9;
                fContent = m_Font;
                {
                    SizeF sx = g.MeasureString(s, fContent); WidthTextContent = sx.Width; FontSizeTextContent = metrics.PositionsFont2;
                    while (WidthTextContent > xContentEnd - xContentBegin && FontSizeTextContent > 7) {
                        FontSizeTextContent--;
                        fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Regular, GraphicsUnit.Point);
                        SizeF sy = g.MeasureString(s, fContent);
                        WidthTextContent = sy.Width;
                    }

                    // origin.Y − 67.5 + 30 is sby + 31, just under the name line at sby + 30.2.
                    g.DrawString(s, fContent, Brushes.Black, sbx + 35, origin.Y - 67.50F + 28 + 2F, sfmtLeftBottom);
                    s = m_Data.ToAddr.Trim();
                    s = s.Replace(Separators, " ");
                    int s2 = s.Length + 1;
                    if (m_Data.NoteForAddress.Trim() != "") {
                        s = s + "(" + m_Data.NoteForAddress.Trim();
                    }

                    xContentBegin = 44.5F;
                    xContentEnd = metrics.l3 + metrics.l4 - 9;
                    fContent = m_FontBold;
                    {
                        SizeF sz = g.MeasureString(s, fContent);
                        WidthTextContent = sz.Width;
                        FontSizeTextContent = metrics.PositionsFont2;
                        while (WidthTextContent > xContentEnd * 2 - xContentBegin && FontSizeTextContent > 7) {
                            FontSizeTextContent--;
                            fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Bold, GraphicsUnit.Point);
                            WidthTextContent = g.MeasureString(s, fContent).Width;
                        }
                        CountCharInWrap = CalcWrap(g, fContent, xContentEnd - xContentBegin, s);
                        s2 = s2 - CountCharInWrap;
                        if (CountCharInWrap == s.Length && m_Data.NoteForAddress.Trim() != "") {
                            s += ")";
                            CountCharInWrap++;
                        }

                        // The first address line has its bottom at sby + 37, just under the
                        // address line at sby + 36.0.
                        g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, origin.X + 50.50F, origin.Y - 67.50F + 35F + 1, sfmtLeftBottom);
                        s = s.Substring(CountCharInWrap);
                        s = s.Replace(Separators, " ");
                        if (s != "") {
                            CountCharInWrap = CalcWrap(g, fContent, xContentEnd, s);
                            s2 = s2 - CountCharInWrap;
                            s = s.Substring(0, CountCharInWrap);
                            if (m_Data.NoteForAddress.Trim() != "" && s2 < 0) {
                                s += ")";
                            }
                            g.DrawString(s, fContent, Brushes.Black, origin.X + 10, origin.Y - 67.70F + 42, sfmtLeftBottom);
                        }

                        // Index digits centred in the six cells, with their bottoms on the address
                        // line.
                        s = m_Data.ToIndex;
                        for (int i = 0; i <= s.Length - 1; i++) {
                            float x = srx + 5 * i + 2.5F;
                            g.DrawString(s.Substring(i, 1), m_Font, Brushes.Black, x, origin.Y - 68.50F + 35 + 1, sfmtCenterBottom);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Back page of the Kamchatka form. The origin is moved 6 mm left and 3 mm down. Frames
        /// include a thick 125 × 55 mm box, a value row, a cash-on-delivery row, two name lines, an
        /// address row and index cells at the right of the last row. The data is sized with
        /// calcFont and wrapped at fixed widths.
        /// </summary>
        private void SafeDrawJaF119KamchatkaPage2(PointF orig, IPrinter g, EnvelopeMetrics metrics) {
            // Every position below uses this shifted origin, not the caller's.
            PointF origin = new PointF(orig.X - 6, orig.Y + 3);
            float left = origin.X + 4;
            float top = origin.Y - metrics.h1;
            float bottom = origin.Y + 20;

            float sbx = left + 5;
            // The box top is 74 mm above the shifted origin, and endx and endy are its right and
            // bottom edges.
            float sby = origin.Y - 74F;
            float srx = sbx + 11;
            // The receipt section below is placed from endy, the box bottom, instead of from the
            // origin.
            float endx = 125F + sbx;
            float endy = 55F + sby;

            string s;

            // Rows fall at sby + 14.1, 21.2, 28.3 (name caption at + 2.2), 35.4 (second name line
            // at + 1.5), 42.5 (address) and 49.6 (last line).
            float dfb = 7.1F;

            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                g.DrawLine(m_PenThick, left, top, left, bottom);
                g.DrawRectangle(m_PenThick, sbx, sby, endx - sbx, endy - sby);

                g.DrawString("Обведённое жирной чертой заполняется отправителем",
                    m_FontArea, m_BrushArea, sbx + 38, sby - 5, sfmtCenterTop);

                using (Font f = new Font(_FontFamilyArea, 3.5F, FontStyle.Italic, GraphicsUnit.Millimeter, m_FontArea.GdiCharSet, true)) {
                    float a = left;
                    float b = (bottom - top) / 2;

                    object st = g.SaveGraphicState();

                    g.RotateTransformNotAppend(180);
                    StringFormat stf = new StringFormat(StringFormatFlags.DirectionVertical);
                    stf.Alignment = StringAlignment.Center;
                    g.DrawString("Место для клея", f, m_BrushArea, -a, -b, stf);

                    g.RestoreGraphicState(st);
                }

                using (Font f = new Font(_FontFamilyArea, 2.7F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                    g.DrawString("ф.119", f, m_BrushArea,
                        origin.X + metrics.l3 + metrics.l4 + 10, origin.Y - metrics.h2 - 26.50F - 2, sfmtCenterTop);
                }

                using (Font fntArea = new Font(_FontFamilyArea, metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point)) {
                    using (Font fntSub = new Font(_FontFamilyArea, 2.5F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                        top = sby + 7;
                        g.DrawLine(m_PenArea, sbx + 2, sby + 7, sbx + 45, sby + 7);
                        g.DrawString("(вид отправления)", fntSub, m_BrushArea, sbx + 23, sby + 7, sfmtCenterTop);
                        g.DrawString("за №", fntArea, m_BrushArea, sbx + 45.50F, sby + 7, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 54.75F, sby + 8, sbx + 125, sby + 8);

                        int i; float x;
                        for (i = 1; i <= 14; i++) {
                            x = sbx + 125 - 5 * i;
                            g.DrawLine(m_PenArea, x, sby, x, sby + 8);
                        }


                        // The declared-value line starts 3 mm after the measured caption, so a
                        // wider caption font moves it right.
                        bottom = top + dfb;
                        g.DrawString("сумма объявленной ценности", fntArea, m_BrushArea, sbx + 2F, bottom, sfmtLeftBottom);
                        // Caption width measured in fntArea, the same font it is drawn with.
                        float w = g.MeasureString("сумма объявленной ценности", fntArea).Width;
                        g.DrawLine(m_PenArea, sbx + w + 3, bottom, sbx + w + 30, bottom);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + w + 31, bottom, sfmtLeftBottom);



                        float bottom100 = bottom + dfb;
                        g.DrawString("наложенный платеж на", fntArea, m_BrushArea, sbx + 2, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 34, bottom100, sbx + 54, bottom100);
                        g.DrawString("руб.", fntArea, m_BrushArea, sbx + 55, bottom100, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, sbx + 61, bottom100, sbx + 71, bottom100);
                        g.DrawString("коп.", fntArea, m_BrushArea, sbx + 72, bottom100, sfmtLeftBottom);

                        float ffb = bottom100 + dfb;
                        // The name caption and its line sit 2.2 mm below the row step.
                        g.DrawString("наименование адресата", fntArea, m_BrushArea, sbx + 2, ffb + 2.2F, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, srx + 24, ffb + 2.2F, sbx + 123, ffb + 2.2F);

                        float dffb = ffb + dfb;
                        // A second full-width name line, 1.5 mm below its row step.
                        g.DrawLine(m_PenArea, sbx + 2, dffb + 1.5F, sbx + 123, dffb + 1.5F);

                        float dfdffb = dffb + dfb;
                        g.DrawString("адрес", fntArea, m_BrushArea, sbx + 2, dfdffb, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, srx, dfdffb, sbx + 123, dfdffb);

                        float b = dfdffb + dfb;
                        g.DrawLine(m_PenArea, sbx + 2, b, sbx + 123, b);

                        // Six 5 mm index cells, 6 mm tall, from sbx + 83 to sbx + 113, on the last
                        // line.
                        g.DrawLine(m_PenArea, sbx + 123 - 30 - 10, b - 6, sbx + 123 - 10, b - 6);
                        for (i = 0; i <= 6; i++) {
                            x = sbx + 123 - 30 - 10 + 5 * i;
                            g.DrawLine(m_PenArea, x, b - 6, x, b);
                        }


                        float dxltr = 6F;
                        g.DrawString("Вручен, оплачен \"", fntArea, m_BrushArea,
                            origin.X + 3 + dxltr, endy + 5, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 28 + dxltr, endy + 5, origin.X + 34 + dxltr, endy + 5);
                        g.DrawString("\"", fntArea, m_BrushArea, origin.X + 34.5F + dxltr, endy + 5, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 36 + dxltr, endy + 5, origin.X + 58 + dxltr, endy + 5);
                        g.DrawString("20", fntArea, m_BrushArea, origin.X + 58.50F + dxltr, endy + 5, sfmtLeftBottom);
                        g.DrawLine(m_PenArea, origin.X + 62 + dxltr, endy + 5, origin.X + 66 + dxltr, endy + 5);
                        g.DrawString("г.", fntArea, m_BrushArea, origin.X + 66.50F + dxltr, endy + 5, sfmtLeftBottom);

                        g.DrawString("лично", fntArea, m_BrushArea, origin.X + 86 + dxltr, endy + 3 + 0.5F, sfmtCenterBottom);
                        g.DrawLine(m_PenArea, origin.X + 75 + dxltr, endy + 3 + 0.5F, origin.X + 97 + dxltr, endy + 3 + 0.5F);
                        g.DrawString("по доверенности", fntArea, m_BrushArea, origin.X + 86 + dxltr, endy + 3 + 0.5F, sfmtCenterTop);

                        g.DrawLine(m_PenArea, origin.X + 102 + dxltr, endy + 5, origin.X + metrics.l3 + metrics.l4 + dxltr + 5, endy + 5);
                        g.DrawString("(кому)", fntSub, m_BrushArea, origin.X + 115 + dxltr, endy + 5, sfmtCenterTop);

                        float sze = 3.0F;
                        // Smaller stamp boxes (22 mm square) centred 20 mm below the box bottom.
                        DrawStampBox(g, origin.X + 15.5F + dxltr, endy + 10 + 11 - 1, 11);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12 + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12 + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("назначения отправления)", fntSub, m_BrushArea, origin.X + 3 + 12.50F + dxltr, origin.Y + 12 + 0.5F + sze * 2, sfmtCenterTop);

                        DrawStampBox(g, origin.X + 15.5F + dxltr + 100F, endy + 10 + 11 - 1, 11);
                        g.DrawString("(оттиск календарного", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12 + 0.5F, sfmtCenterTop);
                        g.DrawString("штемпеля ОПС места", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12 + 0.5F + sze, sfmtCenterTop);
                        g.DrawString("оформления уведомления)", fntSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F + dxltr + 6, origin.Y + 12 + 0.5F + sze * 2, sfmtCenterTop);

                        g.DrawLine(m_PenArea, origin.X + 33 + dxltr, origin.Y + 15, origin.X + 33 + dxltr + 65, origin.Y + 15);
                        g.DrawString("(подпись руководителя объекта почтовой связи)", fntSub, m_BrushArea,
                            origin.X + 3 + (metrics.l3 + metrics.l4) / 2 + dxltr, origin.Y + 15, sfmtCenterTop);
                    }
                }
            }

            Font fContent; float FontSizeTextContent; int CountCharInWrap;
            /* (1-я строка) */ {
                // Data text is sized from PositionsFont2 through calcFont, which always starts one
                // point lower.
                FontSizeTextContent = metrics.PositionsFont2;
                // strt starts at the name row, sby + 28.3, and moves down one row per printed
                // line.
                float strt = sby + 7 + dfb + dfb + dfb;
                {
                    s = m_Data.ToName.Trim();
                    s = s.Replace(Separators, " ");
                    // The name font is sized so the whole name fits 209 mm across both name lines.
                    // The first line wraps at 88 mm, after the caption.
                    using (fContent = calcFont(g, FontSizeTextContent, s, 209, FontStyle.Regular)) {
                        CountCharInWrap = CalcWrap(g, fContent, 88, s);
                        g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, sbx + 35, strt + 2.7F, sfmtLeftBottom);
                        // The guard keeps Substring inside the string when the count reaches its
                        // length.
                        s = s.Substring(CountCharInWrap > s.Length ? s.Length : CountCharInWrap);

                        // Everything left goes on the second name line, at the box's left edge,
                        // without wrapping.
                        strt += dfb;
                        if (s != "") {
                            g.DrawString(s, fContent, Brushes.Black, sbx, strt, sfmtLeftBottom);
                        }
                    }

                    s = m_Data.ToAddr.Trim();
                    s = s.Replace(Separators, " ");
                    int s2 = s.Length + 1;
                    if (m_Data.NoteForAddress.Trim() != "") {
                        s = s + "(" + m_Data.NoteForAddress.Trim();
                    }

                    strt += dfb;
                    // The address font is sized for 190 mm in total. The first line wraps at 110
                    // mm, starting at srx, after the "address" caption.
                    using (fContent = calcFont(g, FontSizeTextContent, s, 190, FontStyle.Regular)) {
                        // The second line wraps at 80 mm, so it ends before the index cells at the
                        // right.
                        CountCharInWrap = CalcWrap(g, fContent, 200 - 90, s);
                        if (CountCharInWrap == s.Length && m_Data.NoteForAddress.Trim() != "") {
                            s += ")";
                            CountCharInWrap++;
                        }

                        g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, srx, strt + 0.5F, sfmtLeftBottom);
                        s = s.Substring(CountCharInWrap > s.Length ? s.Length : CountCharInWrap);

                        // strt moves 7.1 mm down and then back 1 mm, so the second address line
                        // and the index (strt + 1) land on the last line at sby + 49.6.
                        strt += dfb;
                        strt--;

                        s2 = s2 - CountCharInWrap;

                        if (s != "") {
                            CountCharInWrap = CalcWrap(g, fContent, 200 - 120, s);
                            s2 = s2 - CountCharInWrap;
                            s = s.Substring(0, CountCharInWrap);
                            if (m_Data.NoteForAddress.Trim() != "" && s2 < 0) {
                                s += ")";
                            }
                            g.DrawString(s, fContent, Brushes.Black, sbx, strt + 1.5F, sfmtLeftBottom);
                        }
                    }


                    // Digits centred in the right-hand cells at sbx + 85.5 + 5i, bottoms on the
                    // last line.
                    s = m_Data.ToIndex;
                    for (int i = 0; i <= s.Length - 1; i++) {
                        float x = sbx + 123 - 30 - 10 + 5 * i + 2.5F;
                        g.DrawString(s.Substring(i, 1), m_Font, Brushes.Black, x, strt + 1F, sfmtCenterBottom);
                    }
                }
            }
        }

        /// <summary>
        /// Back page of the older Form119. Form119_new is sent to its own method. Here frames are
        /// drawn relative to the origin with rows 7 mm apart, and the recipient data is placed on
        /// the name and address rows.
        /// </summary>
        private void DrawJaF119Page2(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            // Form119_new has a different back layout, so it leaves early.
            if (metrics.envelope == EnvelopeSize.Form119_new) {
                SafeDrawJaF119NewPage2(origin, g, metrics);
                return;
            }

            string s;
            // Frames follow the preview or ADrawFrames rule, and the data below is printed either
            // way.
            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                float left = origin.X - 2.5F;
                float top = origin.Y - metrics.h1;
                float bottom = origin.Y + 20;
                g.DrawLine(m_PenThick, left, top, left, bottom);
                // Thick box from origin.X + 3, 68.5 mm above the origin, l3 + l4 − 3 wide and 45
                // mm tall.
                g.DrawRectangle(m_PenThick, origin.X + 3, origin.Y - 68.50F, -3 + metrics.l3 + metrics.l4, 45);
                g.DrawLine(m_PenArea, origin.X + 6, origin.Y - 68.50F + 7, origin.X + 50, origin.Y - 68.50F + 7);
                g.DrawString("(вид и категория отправления)", m_FontSub, m_BrushArea, origin.X + 28, origin.Y - 68.50F + 7, sfmtCenterTop);
                g.DrawString("за №", m_FontArea, m_BrushArea, origin.X + 52.50F, origin.Y - 68.50F + 7, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + metrics.l3 + metrics.l4 - 70, origin.Y - 68.50F + 7.50F, origin.X + metrics.l3 + metrics.l4, origin.Y - 68.50F + 7.50F);
                int i;
                // Fourteen 5 mm number cells counted back from the box's right edge, each 7.5 mm
                // tall.
                for (i = 1; i <= 14; i++) {
                    g.DrawLine(m_PenArea, origin.X + metrics.l3 + metrics.l4 - 5 * i, origin.Y - 68.50F + 7.50F, origin.X + metrics.l3 + metrics.l4 - 5 * i, origin.Y - 68.50F);
                }
                // Rows at +14 (acceptance date and amount), +21 (value and cash on delivery), +28
                // (name), +35 (address) and +42 (extra line) from the box top.
                g.DrawString("Дата приема: ", m_FontArea, m_BrushArea, origin.X + 6, origin.Y - 68.50F + 14, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 26, origin.Y - 68.50F + 14, origin.X + 64, origin.Y - 68.50F + 14);
                g.DrawString("Сумма", m_FontArea, m_BrushArea, origin.X + 65, origin.Y - 68.50F + 14, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 75, origin.Y - 68.50F + 14, origin.X + 108, origin.Y - 68.50F + 14);
                g.DrawString("руб.", m_FontArea, m_BrushArea, origin.X + 108.50F, origin.Y - 68.50F + 14, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 114, origin.Y - 68.50F + 14, origin.X + 124, origin.Y - 68.50F + 14);
                g.DrawString("коп.", m_FontArea, m_BrushArea, origin.X + 124, origin.Y - 68.50F + 14, sfmtLeftBottom);
                g.DrawString("объявленная ценность на", m_FontArea, m_BrushArea, origin.X + 6, origin.Y - 68.50F + 21, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 39, origin.Y - 68.50F + 21, origin.X + 53, origin.Y - 68.50F + 21);
                g.DrawString("руб. наложенный платеж на", m_FontArea, m_BrushArea, origin.X + 53.50F, origin.Y - 68.50F + 21, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 94.50F, origin.Y - 68.50F + 21, origin.X + 108.50F, origin.Y - 68.50F + 21);
                g.DrawString("руб.", m_FontArea, m_BrushArea, origin.X + 108.50F, origin.Y - 68.50F + 21, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 114, origin.Y - 68.50F + 21, origin.X + 124, origin.Y - 68.50F + 21);
                g.DrawString("коп.", m_FontArea, m_BrushArea, origin.X + 124, origin.Y - 68.50F + 21, sfmtLeftBottom);
                g.DrawString("наименование адресата", m_FontArea, m_BrushArea, origin.X + 6, origin.Y - 68.50F + 28, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 44, origin.Y - 68.50F + 28, origin.X + metrics.l3 + metrics.l4 - 3, origin.Y - 68.50F + 28);
                g.DrawString("адрес", m_FontArea, m_BrushArea, origin.X + 6, origin.Y - 68.50F + 35, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 44, origin.Y - 68.50F + 35, origin.X + metrics.l3 + metrics.l4 - 3, origin.Y - 68.50F + 35);

                // Six index cells from origin.X + 14 to + 44, 6.5 mm tall, on the address line.
                g.DrawLine(m_PenArea, origin.X + 14, origin.Y - 68.50F + 35, origin.X + 44, origin.Y - 68.50F + 35);
                for (i = 0; i <= 6; i++) {
                    g.DrawLine(m_PenArea, origin.X + 14 + 5 * i, origin.Y - 68.50F + 35, origin.X + 14 + 5 * i, origin.Y - 68.50F + 35 - 6.5F);
                }
                g.DrawLine(m_PenArea, origin.X + 14, origin.Y - 68.50F + 35 - 6.5F, origin.X + 44, origin.Y - 68.50F + 35 - 6.5F);
                g.DrawLine(m_PenArea, origin.X + 6, origin.Y - 68.50F + 42, origin.X + metrics.l3 + metrics.l4 - 3, origin.Y - 68.50F + 42);
                g.DrawString("Вручен, выплачен \"", m_FontArea, m_BrushArea, origin.X + 3, origin.Y - 16F, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 28, origin.Y - 16F, origin.X + 34, origin.Y - 16F);
                g.DrawString("\"", m_FontArea, m_BrushArea, origin.X + 34.5F, origin.Y - 16F, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 36, origin.Y - 16F, origin.X + 58, origin.Y - 16F);
                g.DrawString("20", m_FontArea, m_BrushArea, origin.X + 58.50F, origin.Y - 16F, sfmtLeftBottom);
                g.DrawLine(m_PenArea, origin.X + 62, origin.Y - 16F, origin.X + 66, origin.Y - 16F);
                g.DrawString("г.", m_FontArea, m_BrushArea, origin.X + 66.50F, origin.Y - 16F, sfmtLeftBottom);
                g.DrawString("лично", m_FontArea, m_BrushArea, origin.X + 86, origin.Y - 18.50F, sfmtCenterBottom);
                g.DrawLine(m_PenArea, origin.X + 75, origin.Y - 18.50F, origin.X + 97, origin.Y - 18.50F);
                g.DrawString("по доверенности", m_FontArea, m_BrushArea, origin.X + 86, origin.Y - 18.50F, sfmtCenterTop);
                g.DrawLine(m_PenArea, origin.X + 102, origin.Y - 16F, origin.X + metrics.l3 + metrics.l4, origin.Y - 16F);
                g.DrawString("(кому)", m_FontSub, m_BrushArea, origin.X + 118, origin.Y - 16F, sfmtCenterTop);
                DrawStampBox(g, origin.X + 3 + 12.50F, origin.Y - 0.50F);
                g.DrawString("(оттиск КПШ ОПС места", m_FontSub, m_BrushArea, origin.X + 3 + 12.50F, origin.Y + 12F + 0.5F, sfmtCenterTop);
                // Caption lines are spaced by the printer's height for m_FontSub.
                g.DrawString("назначения и дня", m_FontSub, m_BrushArea, origin.X + 3 + 12.50F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(m_FontSub), sfmtCenterTop);
                g.DrawString("поступления отправления)", m_FontSub, m_BrushArea, origin.X + 3 + 12.50F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(m_FontSub) * 2, sfmtCenterTop);
                DrawStampBox(g, origin.X + metrics.l3 + metrics.l4 - 12.50F, origin.Y - 0.50F);
                g.DrawString("(оттиск КПШ ОПС места", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F, origin.Y + 12F + 0.5F, sfmtCenterTop);
                g.DrawString("и дня оформления", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(m_FontSub), sfmtCenterTop);
                g.DrawString("уведомления)", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 - 12.50F, origin.Y + 12F + 0.5F + m_Printer.GetHeight(m_FontSub) * 2, sfmtCenterTop);
                g.DrawLine(m_PenArea, origin.X + 3 + 25 + 10, origin.Y + 15, origin.X + metrics.l3 + metrics.l4 - 25 - 10, origin.Y + 15);
                g.DrawString("(подпись руководителя объекта почтовой связи)", m_FontSub, m_BrushArea, origin.X + 3 + (metrics.l3 + metrics.l4) / 2, origin.Y + 15, sfmtCenterTop);
            }

            // The data matches the 2008 method, moved for this layout. The name starts at x +
            // 39.5, the first address line at x + 45.5, the second at x + 6, and the index cells
            // at x + 16.5 + 5i.
            s = m_Data.ToName.Trim();
            s = s.Replace(Separators, " ");
            float xContentBegin, xContentEnd;
            Font fContent; float WidthTextContent; float FontSizeTextContent; int CountCharInWrap;
            /* (1-я строка) */ {
                SizeF m = g.MeasureString("наименование адресата", m_FontArea);
                xContentBegin = m.Width;
                xContentEnd = metrics.l3 + metrics.l4 - 9;
                fContent = m_Font;
                {
                    SizeF sx = g.MeasureString(s, fContent); WidthTextContent = sx.Width; FontSizeTextContent = metrics.PositionsFont2;
                    while (WidthTextContent > xContentEnd - xContentBegin && FontSizeTextContent > 7) {
                        FontSizeTextContent--;
                        fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Regular, GraphicsUnit.Point);
                        SizeF sy = g.MeasureString(s, fContent);
                        WidthTextContent = sy.Width;
                    }

                    // The name's bottom is 0.5 mm below the name row line.
                    g.DrawString(s, fContent, Brushes.Black, origin.X + 39.5F, origin.Y - 68.50F + 28.50F, sfmtLeftBottom);
                    s = m_Data.ToAddr.Trim();
                    s = s.Replace(Separators, " ");
                    int s2 = s.Length + 1;
                    if (m_Data.NoteForAddress.Trim() != "") {
                        s = s + "(" + m_Data.NoteForAddress.Trim();
                    }

                    xContentBegin = 44.5F;
                    xContentEnd = metrics.l3 + metrics.l4 - 10;
                    fContent = m_FontBold;
                    {
                        SizeF sz = g.MeasureString(s, fContent);
                        WidthTextContent = sz.Width;
                        FontSizeTextContent = metrics.PositionsFont2;
                        while (WidthTextContent > xContentEnd * 2 - xContentBegin && FontSizeTextContent > 7) {
                            FontSizeTextContent--;
                            fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Bold, GraphicsUnit.Point);
                            WidthTextContent = g.MeasureString(s, fContent).Width;
                        }
                        CountCharInWrap = CalcWrap(g, fContent, xContentEnd - xContentBegin, s);
                        s2 = s2 - CountCharInWrap;
                        if (CountCharInWrap == s.Length && m_Data.NoteForAddress.Trim() != "") {
                            s += ")";
                            CountCharInWrap++;
                        }

                        // The first address line is drawn after the index cells; the second runs
                        // from the box's left side.
                        g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, origin.X + 45.50F, origin.Y - 68.50F + 35.50F, sfmtLeftBottom);
                        s = s.Substring(CountCharInWrap);
                        s = s.Replace(Separators, " ");
                        if (s != "") {
                            CountCharInWrap = CalcWrap(g, fContent, xContentEnd, s);
                            s2 = s2 - CountCharInWrap;
                            s = s.Substring(0, CountCharInWrap);
                            if (m_Data.NoteForAddress.Trim() != "" && s2 < 0) {
                                s += ")";
                            }
                            g.DrawString(s, fContent, Brushes.Black, origin.X + 6, origin.Y - 68.50F + 42.50F, sfmtLeftBottom);
                        }

                        // Digit i is centred in cell i, whose left edge is origin.X + 14 + 5i.
                        s = m_Data.ToIndex;
                        for (int i = 0; i <= s.Length - 1; i++) {
                            g.DrawString(s.Substring(i, 1), m_Font, Brushes.Black, origin.X + 16.50F + 5 * i, origin.Y - 68.50F + 35, sfmtCenterBottom);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draws a dotted 50 × 15 mm outline for a barcode, left of and above the origin. Dots of
        /// 0.3 mm go every 0.8 mm, black or grey by ADrawFrames. Each long side gets 63 dots,
        /// because the loop runs while i &lt; x + 50.
        /// </summary>
        private void DrawBarCodePlaceF119New(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            float x = origin.X - metrics.l2 - 2;
            float y = origin.Y - metrics.h2 - 27;
            float width = 50;
            float height = 15;
            float size = 0.3f;
            Brush brush = Settings.GetInstance().ADrawFrames ? Brushes.Black : Brushes.Gray;

            // Top and bottom edges.
            for (float i = x; i < x + width; i += 0.8f) {
                g.FillEllipse(brush, i, y, size, size);
                g.FillEllipse(brush, i, y + height, size, size);
            }

            // Left and right edges, using the same spacing.
            for (float i = y; i < y + height; i += 0.8f) {
                g.FillEllipse(brush, x, i, size, size);
                g.FillEllipse(brush, x + width, i, size, size);
            }
        }

        /// <summary>
        /// Front frames of the Form119_new family: a stamp box with a three-line caption, a thick
        /// line right of the address area, the barcode outline, the headings, the kind checkboxes,
        /// the form name, and the embedded logo image.
        /// </summary>
        private void DrawF119NewPage1Frames(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            // The stamp box is centred 12 mm left of the middle of the sender width, 24.5 mm above
            // the origin, and its caption starts 13 mm below that centre.
            float bboxpos_x = origin.X - metrics.l2 + metrics.l5 / 2 - 12;
            float bboxpos_y = origin.Y - 12 - 12.5F;
            DrawStampBox(g, bboxpos_x, bboxpos_y);
            // The thick vertical line runs 3 mm right of the address lines, from 20 mm below the
            // origin up past the h2 line.
            g.DrawLine(m_PenThick, origin.X + metrics.l3 + metrics.l4 + 3, origin.Y + 20, origin.X + metrics.l3 + metrics.l4 + 3, origin.Y - metrics.h2 - 23);
            DrawBarCodePlaceF119New(origin, g, metrics);

            using (Font f = new Font(_FontFamilyArea, 4.5F, FontStyle.Bold, GraphicsUnit.Millimeter)) {
                float x = origin.X + metrics.l3 + 10;
                float y = origin.Y - metrics.h2 - 7;
                g.DrawString("УВЕДОМЛЕНИЕ", f, m_BrushArea, x, y - 16, sfmtCenterTop);
                g.DrawString("о вручении:", f, m_BrushArea, x, y - 11, sfmtCenterTop);
            }

            using (Font f = new Font(_FontFamilyArea, 2.75F, FontStyle.Bold, GraphicsUnit.Millimeter)) {
                float x = origin.X + metrics.l3 + 40;
                float y = origin.Y - metrics.h2 - 8;
                g.DrawString("Простое", f, m_BrushArea, x, y - 16, sfmtCenterTop);
                // A short line separates the two delivery kinds, 12.8 mm above the y base.
                float dfb = 12.8F;
                g.DrawLine(m_PenArea, x - 5.5f, y - dfb, x + 5.5F, y - dfb);
                g.DrawString("Заказное", f, m_BrushArea, x, y - 12.7f, sfmtCenterTop);
            }

            using (Font f = new Font(_FontFamilyArea, 2, FontStyle.Bold, GraphicsUnit.Millimeter)) {
                g.DrawString("ПОЧТА РОССИИ", f, m_BrushArea, origin.X + 114, origin.Y + 11.5F, sfmtCenterTop);
            }
            {
                // The vertical instruction runs down the right-hand strip at origin.X + 125. A new
                // StringFormat is made for each call.
                g.DrawString("На этой стороне напишите свой адрес", m_FontArea, m_BrushArea,
                    origin.X + 125, origin.Y - 60, new StringFormat(StringFormatFlags.DirectionVertical));
            }
            {
                // Checkboxes in two rows 4 mm apart, with columns at 0, 20, 43, 68 and 95 mm. The
                // "with declared value" label goes on to a third line.
                float x = origin.X;
                float y = origin.Y - metrics.h2 - 3;
                using (Font f = new Font(_FontFamilyArea, 2.7F, FontStyle.Regular, GraphicsUnit.Millimeter)) {
                    DrawCheckbox2(g, x, y, "Письмо", f);
                    DrawCheckbox2(g, x, y + 4, "Заказное(ая)", f);
                    DrawCheckbox2(g, x + 20, y, "Бандероль", f);
                    DrawCheckbox2(g, x + 20, y + 4, "С объявленной", f);
                    g.DrawString("ценностью", f, m_BrushArea, x + 24, y + 7, sfmtLeftBottom);
                    DrawCheckbox2(g, x + 43, y, "Посылка", f);
                    DrawCheckbox2(g, x + 43, y + 4, "Обыкновенная", f);
                    DrawCheckbox2(g, x + 68, y, "Почтовый перевод", f);
                    DrawCheckbox2(g, x + 68, y + 4, "Ускоренный", f);
                    DrawCheckbox2(g, x + 95, y + 4, "Простой", f);

                    // The caption line spacing comes from m_FontSub, while the text itself uses
                    // the local 2.7 mm font.
                    float h = m_Printer.GetHeight(m_FontSub);
                    g.DrawString("(оттиск календарного", f, m_BrushArea, bboxpos_x, bboxpos_y + 13, sfmtCenterTop);
                    g.DrawString("штемпеля ОПС места", f, m_BrushArea, bboxpos_x, bboxpos_y + 13 + h, sfmtCenterTop);
                    g.DrawString("вручения уведомления)", f, m_BrushArea, bboxpos_x, bboxpos_y + 13 + h * 2, sfmtCenterTop);
                    g.DrawString("ф.119", f, m_BrushArea, origin.X + metrics.l3 + metrics.l4 + 5.5F, origin.Y - metrics.h2 - 26.50F, sfmtCenterTop);
                }

                {
                    Type tp = this.GetType();
                    Assembly asm = tp.Assembly;

                    // Reads an embedded resource by its full name, so a renamed resource or
                    // namespace breaks this call. The image is drawn into a fixed 12 × 13 mm box,
                    // and both stream and image are disposed afterwards.
                    using (Stream resource = asm.GetManifestResourceStream("PrintEnvelope.post_logo.PNG")) {
                        using (Image img = Image.FromStream(resource)) {
                            g.DrawImage(img,
                                origin.X + 108, origin.Y - 2,
                                12, 13,
                                false);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Front frames of the older Form119. The new family is sent to DrawF119NewPage1Frames.
        /// Here it draws a stamp box with caption, a thick right line, a 50 × 15 mm box, the
        /// headings and two columns of kind checkboxes 4.5 mm apart.
        /// </summary>
        private void DrawJaF119Page1Frames(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            if (isForm119_newFamaly(metrics.envelope)) {
                DrawF119NewPage1Frames(origin, g, metrics);
                return;
            }
            // The stamp box is centred on the sender width, 24.5 mm above the origin, with its
            // two-line caption under it.
            DrawStampBox(g, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12 - 12.50F);
            g.DrawString("(оттиск КПШ ОПС места", m_FontSub, m_BrushArea, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12 + 0.5F, sfmtCenterTop);
            g.DrawString("и дня вручения уведомления)", m_FontSub, m_BrushArea, origin.X - metrics.l2 + metrics.l5 / 2, origin.Y - 12 + 0.5F + m_Printer.GetHeight(m_FontSub), sfmtCenterTop);
            g.DrawLine(m_PenThick, origin.X + metrics.l3 + metrics.l4 + 1.5F, origin.Y + 15, origin.X + metrics.l3 + metrics.l4 + 1.5F, origin.Y - metrics.h2 - 15);
            g.DrawRectangle(m_PenArea, origin.X - metrics.l2, origin.Y - metrics.h2 - 3 - 15, 50, 15);
            using (Font f = new Font(_FontFamilyArea, 14, FontStyle.Regular, GraphicsUnit.Point)) {
                using (Font g1 = new Font(_FontFamilyArea, 12, FontStyle.Regular, GraphicsUnit.Point)) {
                    g.DrawString("УВЕДОМЛЕНИЕ", f, m_BrushArea, origin.X + metrics.l3 + 10, origin.Y - metrics.h2 - 16, sfmtCenterTop);
                    g.DrawString("о вручении:", g1, m_BrushArea, origin.X + metrics.l3 + 10, origin.Y - metrics.h2 - 11, sfmtCenterTop);
                    g.DrawString("Простое Заказное Ускоренное", m_FontArea, m_BrushArea, origin.X + metrics.l3 + 10, origin.Y - metrics.h2 - 5.50F, sfmtCenterTop);
                }
            }
            // The left column starts 2 mm below the h2 line, and the right column is 32 mm further
            // across.
            DrawCheckbox(g, origin.X, origin.Y - metrics.h2 + 2, "Письмо");
            DrawCheckbox(g, origin.X, origin.Y - metrics.h2 + 6.50F, "Бандероль");
            DrawCheckbox(g, origin.X, origin.Y - metrics.h2 + 11, "Посылка");
            DrawCheckbox(g, origin.X, origin.Y - metrics.h2 + 15.50F, "Почтовый перевод");
            DrawCheckbox(g, origin.X + 32, origin.Y - metrics.h2 + 2, "Заказное(ая)");
            DrawCheckbox(g, origin.X + 32, origin.Y - metrics.h2 + 6.50F, "С объявленной");
            g.DrawString("ценностью", m_FontArea, m_BrushArea, origin.X + 32 + 4, origin.Y - metrics.h2 + 9F, sfmtLeftBottom);
            DrawCheckbox(g, origin.X + 32, origin.Y - metrics.h2 + 11, "Обыкновенная");
            DrawCheckbox(g, origin.X + 32, origin.Y - metrics.h2 + 15.50F, "Простой");
            DrawCheckbox(g, origin.X + 32, origin.Y - metrics.h2 + 20, "Ускоренный");
        }

        /// <summary>
        /// Parcel label frames: a 50 × 15 mm box high on the left, a stamp box with caption, the
        /// heading and notice checkboxes, value and cash-on-delivery lines with captions below, and
        /// weight, fee and operator-signature lines under the sender block.
        /// </summary>
        private void DrawJaF7Frames(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            // The box sits 48 mm above the h2 line, at the sender block's left edge.
            g.DrawRectangle(m_PenArea, origin.X - metrics.l2, origin.Y - metrics.h2 - 33 - 15, 50, 15);
            // The stamp box is centred near the stamp corner position used by the envelopes, moved
            // 5.5 mm left and 3.5 mm down.
            DrawStampBox(g, origin.X - metrics.l2 + metrics.l1 + 7 - 12.50F, origin.Y - metrics.h1 - 9 + 12.50F);
            g.DrawString("(Оттиск календарного", m_FontSub, m_BrushArea, origin.X - metrics.l2 + metrics.l1 + 7 - 12.50F, origin.Y - metrics.h1 - 9 + 12.50F + 12.50F + 0.5F, sfmtCenterTop);
            g.DrawString("штемпеля)", m_FontSub, m_BrushArea, origin.X - metrics.l2 + metrics.l1 + 7 - 12.50F, origin.Y - metrics.h1 - 9 + 12.50F + 12.50F + 0.5F + m_Printer.GetHeight(m_FontSub), sfmtCenterTop);
            // The heading font is disposed right after its one use.
            Font f = new Font(_FontFamilyArea, 14, FontStyle.Regular, GraphicsUnit.Point);
            g.DrawString("ПОСЫЛКА", f, m_BrushArea, origin.X + metrics.l3 + 10, origin.Y - metrics.h2 - 46, sfmtCenterTop);
            f.Dispose();
            f = null;
            DrawCheckbox(g, origin.X + metrics.l3 - 15, origin.Y - metrics.h2 - 36, "Уведомление простое");
            DrawCheckbox(g, origin.X + metrics.l3 - 15, origin.Y - metrics.h2 - 32, "Уведомление заказное");

            g.DrawLine(m_PenArea, origin.X + metrics.l3, origin.Y - 32.50F - 16, origin.X + metrics.l3 + metrics.l4, origin.Y - 32.50F - 16);
            g.DrawString("(Сумма объявленной ценности)", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 / 2, origin.Y - 32.50F - 16, sfmtCenterTop);
            g.DrawLine(m_PenArea, origin.X + metrics.l3, origin.Y - 32.50F - 8, origin.X + metrics.l3 + metrics.l4, origin.Y - 32.50F - 8);
            g.DrawString("(Сумма наложенного платежа)", m_FontSub, m_BrushArea, origin.X + metrics.l3 + metrics.l4 / 2, origin.Y - 32.50F - 8, sfmtCenterTop);

            // The weight and fee lines start after their captions' measured widths and end where
            // the sender index area begins (l5 − l8).
            SizeF sx = g.MeasureString("Вес ", m_FontArea);
            float w = sx.Width; g.DrawString("Вес ", m_FontArea, m_BrushArea, origin.X - metrics.l2, origin.Y - metrics.h2 + 6.50F, sfmtLeftBottom);
            g.DrawLine(m_PenArea, origin.X - metrics.l2 + w, origin.Y - metrics.h2 + 6.50F, origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 6.50F);
            float w1 = g.MeasureString("Плата ", m_FontArea).Width;
            g.DrawString("Плата ", m_FontArea, m_BrushArea, origin.X - metrics.l2, origin.Y - metrics.h2 + 13, sfmtLeftBottom);
            g.DrawLine(m_PenArea, origin.X - metrics.l2 + w1, origin.Y - metrics.h2 + 13, origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 13);

            g.DrawLine(m_PenArea, origin.X - metrics.l2, origin.Y - metrics.h2 + 19.50F, origin.X - metrics.l2 + metrics.l5 - metrics.l8, origin.Y - metrics.h2 + 19.50F);
            g.DrawString("(подпись оператора)", m_FontSub, m_BrushArea, origin.X - metrics.l2 + (metrics.l5 - metrics.l8) / 2, origin.Y - metrics.h2 + 19.50F, sfmtCenterTop);
        }

        /// <summary>
        /// Draws the index as large stroked digits, one 5 × 10 mm glyph every 9 mm, from the table
        /// of strokes. Only the first six characters count. A non-digit leaves a blank cell but
        /// still moves the position. It needs m_PenDigit, so Begin_Print must have run.
        /// </summary>
        public static void DrawBigDigits(IPrinter g, float left, float top, string sIndex) {
            sIndex = sIndex.Trim();
            int i;
            int count = 6;
            // Strings shorter than six characters draw only what they have, so an empty trimmed
            // string draws nothing.
            if (sIndex.Length < count) count = sIndex.Length;
            char[] c = sIndex.ToCharArray();
            for (int k = 0; k <= count - 1; k++) {
                // Subtracting 48 turns the characters '0'–'9' into 0–9. Anything else falls
                // outside the range and is skipped.
                i = c[k] - 48;
                if (i >= 0 && i <= 9) {
                    PointF ptfOrigin = PointF.Empty;
                    // Walks the row two values at a time and stops at the first −1 marker or after
                    // seven pairs.
                    for (int j = 0; j <= _IndexDigits.GetLength(1) - 1; j += 2) {
                        if (_IndexDigits[i, j] == -1) {
                            break;
                        }

                        // Grid units become 5 mm steps, so a pair (1, 2) maps to (left + 5, top +
                        // 10).
                        PointF ptf = new PointF(left + Convert.ToSingle(_IndexDigits[i, j] * 5),
                            top + Convert.ToSingle(_IndexDigits[i, j + 1] * 5));
                        // The first point only sets the start, and each later point adds a line
                        // from the previous one.
                        if (j > 0) {
                            g.DrawLine(m_PenDigit, ptfOrigin, ptf);
                        }
                        ptfOrigin = ptf;
                    }
                }
                // The 9 mm step matches the spacing of the dotted stencils and the bar row.
                left += 9;
            }
        }

        /// <summary>
        /// Default stamp box: a 25 mm square centred on the point.
        /// </summary>
        private void DrawStampBox(IPrinter g, float xbox, float ybox) {
            DrawStampBox(g, xbox, ybox, 12.50F);
        }

        /// <summary>
        /// Draws a square of side 2 × halfsize centred at (xbox, ybox), one line per edge, with the
        /// 0.15 mm area pen.
        /// </summary>
        private void DrawStampBox(IPrinter g, float xbox, float ybox, float halfsize) {
            g.DrawLine(m_PenArea, xbox - halfsize, ybox - halfsize, xbox + halfsize, ybox - halfsize);
            g.DrawLine(m_PenArea, xbox - halfsize, ybox + halfsize, xbox + halfsize, ybox + halfsize);
            g.DrawLine(m_PenArea, xbox - halfsize, ybox - halfsize, xbox + halfsize, ybox - halfsize);
            g.DrawLine(m_PenArea, xbox - halfsize, ybox - halfsize, xbox - halfsize, ybox + halfsize);
            g.DrawLine(m_PenArea, xbox + halfsize, ybox - halfsize, xbox + halfsize, ybox + halfsize);
        }

        /// <summary>
        /// Returns the widest measured width among the strings, or 0 for an empty array. It
        /// measures with a Graphics object, not the IPrinter.
        /// </summary>
        private float GetMaxTextWidth(string[] textarr, Font fnt, Graphics g) {
            float m = 0, s;
            foreach (string t in textarr) {
                s = g.MeasureString(t, fnt).Width;
                if (s > m) m = s;
            }
            return m;
        }

        #region Logos
        /// <summary>
        /// Shrinks one side of the box so it takes the image's aspect ratio. If the width that
        /// matches the box height fits, the width becomes that; otherwise the height is reduced.
        /// Example: image 200 × 100 in box 60 × 40 gives 80 &gt; 60, so the height becomes 30 and
        /// the result is 60 × 30.
        /// </summary>
        public static void NormalizeProportion(float img_width, float img_height, ref float width, ref float height) {
            double a = img_width / img_height;
            float h1 = (float)(height * a);
            if (h1 < width) {
                width = h1;
            } else {
                height = (float)(width / a);
            }
        }
        /// <summary>
        /// Sizes and places an already loaded logo image, then draws it. Fill mode keeps the box,
        /// optionally shrunk to the image's proportions. Image-size mode uses the pixel size ÷
        /// 3.80. Alignment settings then move it inside the metrics' logo area.
        /// </summary>
        private void DrawLogo(float xmain, float ymain, EnvelopeMetrics metrics, float xpos, float ypos, float width, float height, Image img) {
            Settings Settings = GALRIRIX.PrintEnvelope.Settings.GetInstance();

            // In fill mode the box is the logo area, narrowed to the image's aspect ratio when
            // proportions are kept.
            if (Settings.ALogoFill) {
                if (Settings.ALogoKeepProportion) {
                    float w2 = (float)(img.Width / 3.80);
                    float h2 = (float)(img.Height / 3.80);

                    NormalizeProportion(w2, h2, ref width, ref height);
                }
            } else if (Settings.ALogoUseImageSize) {
                // Image-size mode ignores the box passed in and uses the picture's pixel
                // dimensions ÷ 3.80.
                width = (float)(img.Width / 3.80);
                height = (float)(img.Height / 3.80);
            }

            // None keeps the position passed in. Left, Middle and Right place the logo at the
            // start, centre or end of the logo area, in both directions.
            AlignMode HA = Settings.ALogoAligmnentH, VA = Settings.ALogoAligmnentV;
            if (HA != AlignMode.None) {
                switch (HA) {
                    case AlignMode.None: break;
                    case AlignMode.Left:
                        xpos = xmain + metrics.LogoAreaX;
                        break;
                    case AlignMode.Middle:
                        xpos = xmain + metrics.LogoAreaX + (metrics.LogoAreaWidth - width) / 2;
                        break;
                    case AlignMode.Right:
                        xpos = xmain + metrics.LogoAreaX + metrics.LogoAreaWidth - width;
                        break;
                }
            }
            if (VA != AlignMode.None) {
                switch (VA) {
                    case AlignMode.None: break;
                    // The vertical setting reuses the horizontal names: Left means top and Right
                    // means bottom. Example: Middle with area Y 5, height 30 and logo 20 gives
                    // ymain + 5 + 5.
                    case AlignMode.Left:
                        ypos = ymain + metrics.LogoAreaY;
                        break;
                    case AlignMode.Middle:
                        ypos = ymain + metrics.LogoAreaY + (metrics.LogoAreaHeight - height) / 2;
                        break;
                    case AlignMode.Right:
                        ypos = ymain + metrics.LogoAreaY + metrics.LogoAreaHeight - height;
                        break;
                }
            }

            // The image is drawn with the final size; the last argument is false.
            m_Printer.DrawImage(img, xpos, ypos, width, height, false);
        }

        /// <summary>
        /// Loads the logo file and draws it. If the file is missing, a preview gets a green box
        /// with diagonals where the logo would go, and a real printer gets nothing. Any error is
        /// logged and not passed on, so a bad image never stops the page.
        /// </summary>
        private void DrawLogo(float xmain, float ymain, EnvelopeMetrics metrics, float xpos, float ypos, float width, float height, string logofilename) {
            try {
                // The image is disposed once drawn.
                if (File.Exists(logofilename)) {
                    using (Image img = Image.FromFile(logofilename)) {
                        DrawLogo(xmain, ymain, metrics, xpos, ypos, width, height, img);
                    }
                } else {
                    // The placeholder is drawn at the box from the settings, before any alignment.
                    if (!m_okRealPrinter) {
                        using (Pen pen = new Pen(Brushes.Green, 0.1F)) {
                            m_Printer.DrawRectangle(pen, xpos, ypos, width, height);
                            m_Printer.DrawLine(pen, xpos, ypos, xpos + width, ypos + height);
                            m_Printer.DrawLine(pen, xpos, ypos + height, xpos + width, ypos);
                        }
                    }
                }
            } catch (Exception e) {
                log.Error("error in DrawLogo", e);
            }
        }

        /// <summary>
        /// Picks the starting box. Fill mode uses the metrics' logo area relative to the origin.
        /// Otherwise it uses the absolute position and size from the settings, which alignment can
        /// still override.
        /// </summary>
        private void DrawLogo(float xmain, float ymain, EnvelopeSize envelope, string logofilename) {
            EnvelopeMetrics metrics = Factory.Metrics(envelope);
            Settings Settings = GALRIRIX.PrintEnvelope.Settings.GetInstance();

            float x, y, width, height;

            // The logo area is stored relative to the origin, so the origin is added here.
            if (Settings.ALogoFill) {
                x = xmain + metrics.LogoAreaX;
                y = ymain + metrics.LogoAreaY;
                width = metrics.LogoAreaWidth;
                height = metrics.LogoAreaHeight;
            } else {
                // These settings values are used as given, without adding the origin.
                x = Settings.ALogoX;
                y = Settings.ALogoY;
                width = Settings.AWidthLogo;
                height = Settings.AHeightLogo;
            }

            DrawLogo(xmain, ymain, metrics, x, y, width, height, logofilename);
        }

        #endregion

        #region 'text on envelopes'
        /// <summary>
        /// Caption widths measured once per envelope in the caption font. The address frame and
        /// text methods use them to start lines and text right after "to whom", "where", "from
        /// whom" and "from where".
        /// </summary>
        private class FontTextWidth {
            public float ToName;
            public float ToAddr;
            public float FromName;
            public float FromAddr;
            public float Address;

            /// <summary>
            /// Each caption includes its trailing space, so the gap after the word is part of the
            /// width.
            /// </summary>
            public FontTextWidth(IPrinter g, Font font) {
                this.ToName = g.MeasureString("Кому ", font).Width;
                this.ToAddr = g.MeasureString("Куда ", font).Width;
                this.FromName = g.MeasureString("От кого ", font).Width;
                this.FromAddr = g.MeasureString("Откуда ", font).Width;
                this.Address = g.MeasureString("адрес", font).Width;
            }
        }
        /// <summary>
        /// One run of text in a single font, part of a line for MeasureText and DrawText. The width
        /// and height are measured once and then cached.
        /// </summary>
        internal class Text : IFormattedTextItem {
            internal string Body { get; set; }
            internal Font Font { get; set; }
            private float? Width = null;
            private float? Height = null;
            internal Text(Font f, string txt) {
                this.Body = txt;
                this.Font = f;
            }

            /// <summary>
            /// The first call measures on the given surface, and later calls return the cached
            /// value even for a different surface.
            /// </summary>
            internal float MeasureWidth(IPrinter g)
            {
                if (!this.Width.HasValue)
                {
                    this.Width = g.MeasureString(this.Body, this.Font).Width;
                }
                return this.Width.Value;
            }
            /// <summary>
            /// The line height comes from Font.Height, not from the surface.
            /// </summary>
            internal float MeasureHeight(IPrinter g)
            {
                if (!this.Height.HasValue)
                {
                    // 25.4 / 96 turns Font.Height from pixels at 96 per inch into millimetres.
                    // Example: 12 pixels gives 3.175 mm.
                    this.Height = 25.4f * this.Font.Height / 96f;
                }
                return this.Height.Value;
            }
        }

        /// <summary>
        /// Marker item that ends the current line in MeasureText and DrawText. It has no content.
        /// </summary>
        internal class BreakLine : IFormattedTextItem
        {
        }

        /// <summary>
        /// Works out the size of a run of Text and BreakLine items. Each line's width is the sum of
        /// its runs and its height is its tallest run. The total width is the widest line and the
        /// height is the sum of line heights. first_line_height is the first line's height, or the
        /// total for a single line.
        /// </summary>
        private void MeasureText(IPrinter g, IEnumerable<IFormattedTextItem> items, out float width, out float height, out float first_line_height)
        {
            height = 0;
            width = 0;
            first_line_height = 0;

            float max_width_line = 0;
            float max_height_line = 0;

            foreach (IFormattedTextItem item in items) {
                Text t = item as Text;
                if (t != null) {
                    max_width_line = max_width_line + t.MeasureWidth(g);
                    if (t.MeasureHeight(g) > max_height_line) {
                        max_height_line = t.MeasureHeight(g);
                    }
                } else {
                    // A break closes the line: the widest line is kept and its height added.
                    if (max_width_line > width) {
                        width = max_width_line;
                    }
                    height = height + max_height_line;
                    // Set only while still 0, so only the first line's height is kept.
                    if (0 == first_line_height) { //only first line
                        first_line_height = max_height_line;
                    }
                    max_height_line = 0;
                    max_width_line = 0;
                }
            }
            // The last line has no break after it, so it is closed here.
            height = height + max_height_line;
            if (max_width_line > width) {
                width = max_width_line;
            }

            // No break was seen, so the single line's height is the total height.
            if (0 == first_line_height) { //only one line
                first_line_height = height;
            }

        }

        /// <summary>
        /// Draws the items left to right. Each run's bottom sits on the line's y, and each break
        /// moves y down by the tallest run of the line just finished. The y passed in is therefore
        /// the bottom of the first line.
        /// </summary>
        private void DrawText(IPrinter g, IEnumerable<IFormattedTextItem> items, float x, float y) {
            Brush txtbrush = Brushes.Black;
            StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
            // Far alignment puts the bottom of each run at texty.
            sf.LineAlignment = StringAlignment.Far;

            float textx = x;
            float texty = y;
            float max_line_height = 0;
            foreach (IFormattedTextItem item in items) {
                Text t = item as Text;
                // At a break, x goes back to the start and y moves down.
                if (t == null) {
                    textx = x;
                    texty = texty + max_line_height;
                    max_line_height = 0;
                } else {
                    // Runs follow each other by their cached widths, with no extra spacing added.
                    g.DrawString(t.Body, t.Font, txtbrush, textx, texty, sf);
                    textx = textx + t.MeasureWidth(g);
                    if (t.MeasureHeight(g) > max_line_height) {
                        max_line_height = t.MeasureHeight(g);
                    }
                }
            }
        }

        /// <summary>
        /// Builds and draws the small "printed in the program" block at the origin, in Verdana at
        /// the size's text-block size. It has a kind-specific first line, the bold program name,
        /// and either a same-line suffix or a second line with the edition. The block's bottom-left
        /// sits at the origin.
        /// </summary>
        private void DrawRussianITText(IPrinter g, EnvelopeMetrics metrics, float xmain, float ymain, EnvelopeSize env) {
            Font fontText = new Font("Verdana", metrics.SizeFontGALRIRIXText, System.Drawing.FontStyle.Regular, GraphicsUnit.Point);
            Font fontBoldText = new Font("Verdana", metrics.SizeFontGALRIRIXText, System.Drawing.FontStyle.Bold, GraphicsUnit.Point);

            // True for any Form119 and for a selected notify custom blank.
            bool isForm119_newfamaly = metrics.IsForm119() || GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIndex >= 0 && GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIsNotify;

            // The first words depend on the item kind: letters get four separate runs, the parcel
            // label and notices one run each, and anything else nothing.
            List<IFormattedTextItem> lines = new List<IFormattedTextItem>();
            /*(1 строка)*/
            if (metrics.IsLetter()) {
                lines.Add(new Text(fontText, "Конверт"));
                lines.Add(new Text(fontText, "напечатан"));
                lines.Add(new Text(fontText, "в"));
                lines.Add(new Text(fontText, "программе"));
            } else if (env == EnvelopeSize.FormJaF7p)
                lines.Add(new Text(fontText, "Ярлык напечатан в программе"));
            else if (isForm119_newfamaly)
                lines.Add(new Text(fontText, "Уведомление напечатано в программе"));


            // The bold run follows on the same line as the first words.
            lines.Add(new Text(fontBoldText, "«Печать конвертов!»"));
            // One edition keeps everything on one line. Every other edition adds a break and a
            // second line with its edition label.
            if (versionPEP == "Домашняя версия") {
                lines.Add(new Text(fontText, ", www.envelope-print.example"));
            } else {
                lines.Add(new BreakLine());
                lines.Add(new Text(fontText, versionPEP + ". Подробнее — www.envelope-print.example"));
            }


            float width, height, first_line_height;
            // The size is measured first so that the block can be placed above the origin.
            MeasureText(g, lines, out width, out height, out first_line_height);
            // On envelopes, white is painted under the block first so that it stays readable over
            // the frames and logo. Forms get no white box.
            if (!metrics.IsForm119()) {
                int indent = 0;
                g.FillRectangle(Brushes.White, xmain - indent, ymain - height - indent, width + indent * 2, height + indent * 2);
            }
            DrawText(g, lines, xmain, ymain - height + first_line_height);
        }
        #endregion

        /// <summary>
        /// Draws a 2.5 mm square with its bottom at ybox, and the label 4 mm to the right, centred
        /// on the box's middle height, in the caption font.
        /// </summary>
        private void DrawCheckbox(IPrinter g, float xbox, float ybox, string s) {
            g.DrawRectangle(m_PenArea, xbox, ybox - 2.5F, 2.5F, 2.5F);
            StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
            sf.LineAlignment = StringAlignment.Center;
            g.DrawString(s, m_FontArea, m_BrushArea, xbox + 4.0F, ybox - 1.25F, sf);
        }

        /// <summary>
        /// Same as DrawCheckbox, but the box is 3 mm wide and the label font is passed in.
        /// </summary>
        private void DrawCheckbox2(IPrinter g, float xbox, float ybox, string s, Font f) {
            g.DrawRectangle(m_PenArea, xbox, ybox - 2.5F, 3F, 2.5F);
            StringFormat sf = new StringFormat(StringFormatFlags.NoWrap);
            sf.LineAlignment = StringAlignment.Center;
            g.DrawString(s, f, m_BrushArea, xbox + 4.0F, ybox - 1.25F, sf);
        }

        /// <summary>
        /// Returns how many leading characters of s fit in MaxWidth, breaking only where the
        /// break-character rules allow. A first piece wider than MaxWidth is still returned whole.
        /// An empty string gives 0, a one-character string gives 1, and a negative MaxWidth gives
        /// 1.
        /// </summary>
        private int CalcWrap(IPrinter g, Font fnt, float MaxWidth, string s) {
            // Callers print s.Substring(0, result), so 0 means nothing is drawn for that line.
            if (s == string.Empty) {
                return 0;
            }
            float imgWidth = 0;
            int stringlen = 0;
            int ptr = 0;
            int max = s.Length - 1;
            char[] symb = s.ToCharArray();
            // Each pass moves stringlen to the next break point. ptr keeps the previous one, which
            // is what is returned when the new piece is too wide.
            while (imgWidth <= MaxWidth) {
                ptr = stringlen;
                // A break falls after a character in EndChars, or before a character in BeginChars
                // or Separators. If none is found, stringlen reaches the last index.
                for (int i = stringlen + 1; i <= max; i++) {
                    stringlen = i;
                    // Example: "ab cd". The space after 'b' makes index 1 a break, so the pieces
                    // tried are "a" and then, with the rest, "ab c".
                    if (EndChars.IndexOf(symb[i]) >= 0 ||
                        (i < max && BeginChars.IndexOf(symb[i + 1]) >= 0) ||
                        (i < max && Separators.IndexOf(symb[i + 1]) >= 0)) {
                        break;
                    }
                }
                // The measured prefix stops one character short of the count that is returned,
                // which is stringlen + 1.
                string str = s.Substring(0, stringlen);
                imgWidth = g.MeasureString(str, fnt).Width;
                // The first piece is already too wide, so it is returned whole. Callers then draw
                // an overflowing line instead of cutting a word.
                if (ptr == 0 && imgWidth > MaxWidth) {
                    return stringlen + 1;
                }
                // A newline right after a piece that fits ends the line there.
                if (stringlen < max && imgWidth <= MaxWidth && Separators.IndexOf(symb[stringlen + 1]) >= 0) {
                    return stringlen + 1;
                }
                // The new piece does not fit, so the count goes back to the previous break. For
                // "ab cd", if "ab c" is too wide, the result is 2, which gives "ab".
                if (imgWidth > MaxWidth) {
                    return ptr + 1;
                }
                // The whole string fits.
                if (stringlen == max) {
                    return stringlen + 1;
                }
            }
            // Reached only when the loop test fails on entry, which happens when MaxWidth is below
            // 0.
            return stringlen + 1;
        }

        #region Japan UA
        /// <summary>
        /// Sends the Ukrainian form to its front or back drawer using the same page rules as the
        /// other forms. The front is drawn only in preview or when ADrawFrames is set.
        /// </summary>
        private void DrawJaUA(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            if (m_PageNo % 2 == 1 && m_allPage || (m_PageOdd && !m_allPage)) {
                if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                    DrawJaF119UAPage1(origin, g, metrics);
                }
            }
            if (m_PageNo % 2 == 0 && m_allPage || (m_PageEven && !m_allPage)) {
                DrawJaF119UAPage2(origin, g, metrics);
            }
        }

        private void DrawJaF119UAPage1(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            // The copy is moved, not the caller's origin.
            PointF start = new PointF(origin.X, origin.Y);
            start.X -= 5;
            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                Type tp = this.GetType();
                Assembly asm = tp.Assembly;
                // Reads the embedded picture by its full resource name and draws it at 14 × 8 mm.
                // Stream and image are disposed afterwards.
                using (Stream resource = asm.GetManifestResourceStream("PrintEnvelope.post_logo_uk.jpg")) {
                    using (Image img = Image.FromStream(resource)) {

                        g.DrawImage(img,
                            start.X + 63, start.Y - 67,
                            14, 8,
                            false);
                    }
                }
                // The thick line runs from 20 mm below the origin to 73 mm above it, 6 mm right of
                // the moved start.
                this.m_Printer.DrawLine(m_PenThick, start.X + 5 + 1, start.Y + 25 - 5, start.X + 5 + 1, start.Y - 68 - 5);
                this.m_Printer.DrawRectangle(m_PenArea, start.X + 10, start.Y - 30, 40, 15);
                // Return-address lines at start.Y + 1, 6, 11, 16 and 21, from x + 62 to x + 126.
                this.m_Printer.DrawLine(m_PenArea, start.X + 62, start.Y + 1, start.X + 126, start.Y + 1);
                this.m_Printer.DrawLine(m_PenArea, start.X + 62, start.Y + 6, start.X + 126, start.Y + 6);
                this.m_Printer.DrawLine(m_PenArea, start.X + 62, start.Y + 11, start.X + 126, start.Y + 11);
                this.m_Printer.DrawLine(m_PenArea, start.X + 62, start.Y + 16, start.X + 126, start.Y + 16);
                this.m_Printer.DrawLine(m_PenArea, start.X + 62, start.Y + 21, start.X + 126, start.Y + 21);
                this.m_Printer.DrawString("(службовi вiдмiтки)", m_FontSub, m_BrushArea, start.X + 30.5F, start.Y - 14.5F, sfmtCenterTop);
                this.m_Printer.DrawString("ф.119", m_FontArea, m_BrushArea, start.X + 125, start.Y - 64, sfmtLeftBottom);
                using (Font f = new Font("Times", 10, FontStyle.Bold, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("Пiдлягає поверненню", f, m_BrushArea, start.X + 78, start.Y - 11, sfmtLeftBottom);
                }
                using (Font f = new Font("Times", 8, FontStyle.Regular, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("Найменування вiдправника поштового вiдправлення", f, m_BrushArea, start.X + 62, start.Y - 7, sfmtLeftBottom);
                    this.m_Printer.DrawString("його адреса, поштовий iндекс", f, m_BrushArea, start.X + 62, start.Y - 4, sfmtLeftBottom);
                }
                using (Font f = new Font("Times", 14, FontStyle.Bold, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("ПОВIДОМЛЕННЯ", f, m_BrushArea, start.X + 48, start.Y - 49, sfmtLeftBottom);
                }
                using (Font f = new Font("Times", 12, FontStyle.Regular, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("про вручення поштового вiдправлення", f, m_BrushArea, start.X + 34, start.Y - 43, sfmtLeftBottom);
                }
                using (Font f = new Font("Times", 11, FontStyle.Regular, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("(просте,рекомендоване)", f, m_BrushArea, start.X + 51, start.Y - 39, sfmtLeftBottom);
                }
                using (Font f = new Font("Times", 9, FontStyle.Regular, GraphicsUnit.Point)) {
                    this.m_Printer.DrawString("(потрiбне пiдкреслити)", f, m_BrushArea, start.X + 56, start.Y - 36, sfmtLeftBottom);
                }
            }
            {
                // Each text line wraps at 64 mm, and fonts are sized to fit two such lines.
                float fw = 64;
                int tw;
                string s;
                float fsize = metrics.PositionsFont2;
                {
                    // h is the y offset of the next text line. It starts at 1.5 and grows by 5, so
                    // text bottoms fall 1 mm below each return line.
                    float h = 1.5F;
                    s = m_Data.NotifyAddrFrom.Trim();
                    s = s.Replace(Separators, " ");
                    // calcFont gives a font at least 1 pt below PositionsFont2 that fits 128 mm,
                    // or its smallest try. The using block disposes it.
                    using (Font f = calcFont(g, fsize, s, fw * 2, FontStyle.Regular)) {
                        int i = 0;
                        while (s != "" && i < 2) {

                            // Each field gets at most two lines, and text past them is dropped.
                            tw = CalcWrap(g, f, fw, s);
                            g.DrawString(s.Substring(0, tw), f, Brushes.Black, start.X + 62, start.Y + h + 0.5F, sfmtLeftBottom);
                            h += 5;
                            // Skips one extra character after the wrap point, the break character.
                            // The guard below stops Substring from going past the end.
                            tw++;
                            i++;

                            // With tw at most the length, the rest is empty once everything is
                            // printed, and the loop ends early.
                            s = s.Substring(tw > s.Length ? s.Length : tw);
                        }
                        s = m_Data.FromName.Trim();
                        s = s.Replace(Separators, " ");
                        using (Font f1 = calcFont(g, fsize, s, fw * 2, FontStyle.Regular)) {
                            i = 0;
                            while (s != "" && i < 2) {
                                tw = CalcWrap(g, f1, fw, s);
                                g.DrawString(s.Substring(0, tw), f1, Brushes.Black, start.X + 62, start.Y + h + 0.5F, sfmtLeftBottom);
                                h += 5;
                                tw++;
                                i++;

                                s = s.Substring(tw > s.Length ? s.Length : tw);
                            }

                            s = m_Data.NotifyIndexFrom.Trim();
                            s = s.Replace(Separators, " ");

                            // The index goes on the next free line without the 0.5 mm drop used
                            // for the other lines.
                            g.DrawString(s, f1, Brushes.Black, start.X + 62, start.Y + h, sfmtLeftBottom);
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Returns a new Verdana font whose measured width of s is at most len. It steps down 1 pt
        /// from startfont, always trying at least one size below it, and stops on the first fit or
        /// once the size is 7 or less. Example: 8.25 → 7.25, then 6.25 if still too wide. Rejected
        /// fonts are disposed, and the caller owns the result.
        /// </summary>
        private Font calcFont(IPrinter g, float startfont, string s, float len, FontStyle fontStyle) {
            float w;
            Font f;
            while (true) {
                // The decrement comes before the first measurement, so the starting size itself is
                // never used.
                startfont--;
                f = new Font("Verdana", startfont, fontStyle, GraphicsUnit.Point);
                w = g.MeasureString(s, f).Width;
                // When the 7 pt floor is reached, the font is returned even if it is still too
                // wide.
                if (w <= len || startfont <= 7) break;
                else f.Dispose();
            }
            return f;
        }

        /// <summary>
        /// Back of the Ukrainian form, with the origin moved 5 mm left. It draws a vertical glue
        /// caption, a thick line, a notched thick outline and the Ukrainian field captions and
        /// lines. It then prints the recipient name and the address with any note.
        /// </summary>
        private void DrawJaF119UAPage2(PointF origin, IPrinter g, EnvelopeMetrics metrics) {
            PointF start = new PointF(origin.X, origin.Y);
            start.X -= 5;
            string s;
            // Frames follow the preview or ADrawFrames rule, and the data block after them is
            // always printed.
            if (!m_okRealPrinter || Settings.GetInstance().ADrawFrames) {
                using (Font fntTrans = new Font(_FontFamilyArea, 3F, System.Drawing.FontStyle.Regular, GraphicsUnit.Millimeter, m_FontArea.GdiCharSet, true)) {
                    float a = start.X + 142;
                    float b = start.Y - 24;

                    object st = g.SaveGraphicState();

                    // Same save, rotate 180° and restore pattern as the other forms, for the
                    // vertical caption at (a, b).
                    g.RotateTransformNotAppend(180);
                    StringFormat stf = new StringFormat(StringFormatFlags.DirectionVertical);
                    stf.Alignment = StringAlignment.Center;
                    g.DrawString("МIСЦЕ НАКЛЕЮВАННЯ", fntTrans, m_BrushArea, -a, -b, stf);

                    g.RestoreGraphicState(st);
                }


                float left = start.X + 137;
                float top = start.Y - 72;
                float bottom = start.Y + 20;
                g.DrawLine(m_PenThick, left, top, left, bottom);
                // Six corners of the thick outline: a rectangle from x + 9 to x + 134 whose
                // top-right corner is cut away down to 64 mm above the origin, leaving room for
                // the receipt number.
                PointF[] arr = new PointF[] {
                    new PointF(start.X + 9, start.Y - 72),
                    new PointF(start.X + 9, start.Y - 25),
                    new PointF(start.X + 134, start.Y - 25),
                    new PointF(start.X + 134, start.Y - 64),
                    new PointF(start.X + 96, start.Y - 64),
                    new PointF(start.X + 96, start.Y - 72)
                };
                g.DrawPolygon(this.m_PenThick, arr);
                // Both fonts are disposed after the captions. fnt0 carries the field words and
                // fnt1 the small explanations under the lines.
                using (Font fnt0 = new Font(_FontFamilyArea, metrics.PositionsFont0, FontStyle.Regular, GraphicsUnit.Point))
                using (Font fnt1 = new Font(_FontFamilyArea, metrics.PositionsFont1, FontStyle.Regular, GraphicsUnit.Point)) {
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 10 + 4, start.Y - 64, start.X + 53 + 4, start.Y - 64);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 57 + 4, start.Y - 64, start.X + 90 + 4, start.Y - 64);
                    this.m_Printer.DrawString("(вид вiдправлення)", fnt1, this.m_BrushArea, start.X + 30 + 4, start.Y - 64 + 0.5F, sfmtCenterTop);
                    this.m_Printer.DrawString("з", fnt0, this.m_BrushArea, start.X + 54 + 4, start.Y - 64, sfmtLeftBottom);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 53 + 4, start.Y - 56, start.X + 101 + 4, start.Y - 56);
                    this.m_Printer.DrawString("оголошеною цiннiстю на", fnt0, this.m_BrushArea, start.X + 10 + 4, start.Y - 56, sfmtLeftBottom);
                    this.m_Printer.DrawString("з пiсляплатою", fnt0, this.m_BrushArea, start.X + 101 + 4, start.Y - 56, sfmtLeftBottom);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 15 + 4, start.Y - 49, start.X + 54 + 4, start.Y - 49);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 75 + 4, start.Y - 49, start.X + 125 + 4, start.Y - 49);
                    this.m_Printer.DrawString("на", fnt0, this.m_BrushArea, start.X + 10 + 4, start.Y - 49, sfmtLeftBottom);
                    this.m_Printer.DrawString("вiдправлене", fnt0, this.m_BrushArea, start.X + 54 + 4, start.Y - 49, sfmtLeftBottom);
                    this.m_Printer.DrawString("(число,мiсяць,рiк)", fnt1, this.m_BrushArea, start.X + 92 + 4, start.Y - 49 + 0.5F, sfmtCenterTop);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 21 + 4, start.Y - 42, start.X + 125 + 4, start.Y - 42);
                    this.m_Printer.DrawString("на iм'я", fnt0, this.m_BrushArea, start.X + 10 + 4, start.Y - 42, sfmtLeftBottom);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 29 + 4, start.Y - 34, start.X + 125 + 4, start.Y - 34);
                    this.m_Printer.DrawString("за адресою", fnt0, this.m_BrushArea, start.X + 10 + 4, start.Y - 34, sfmtLeftBottom);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 9 + 4, start.Y - 27, start.X + 125 + 4, start.Y - 27);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 104 + 4, start.Y - 68, start.X + 131 + 4, start.Y - 68);
                    this.m_Printer.DrawString("за №", fnt0, this.m_BrushArea, start.X + 94 + 4, start.Y - 68, sfmtLeftBottom);
                    this.m_Printer.DrawString("(касового чека(квитанцiї))", fnt1, this.m_BrushArea, start.X + 116 + 4, start.Y - 68 + 0.5F, sfmtCenterTop);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 22 + 4, start.Y - 20, start.X + 30 + 4, start.Y - 20);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 32.5F + 4, start.Y - 20, start.X + 51 + 4, start.Y - 20);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 53 + 4, start.Y - 20, start.X + 61.5F + 4, start.Y - 20);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 83.5F + 4, start.Y - 20, start.X + 125.5F + 4, start.Y - 20);
                    this.m_Printer.DrawString("Вручено\"", fnt0, this.m_BrushArea, start.X + 5 + 4, start.Y - 20, sfmtLeftBottom);
                    this.m_Printer.DrawString("\"", fnt0, this.m_BrushArea, start.X + 30.2F + 4, start.Y - 20, sfmtLeftBottom);
                    this.m_Printer.DrawString("р. особисто", fnt0, this.m_BrushArea, start.X + 61.5F + 4, start.Y - 20, sfmtLeftBottom);
                    this.m_Printer.DrawString("за довiренiстю", fnt0, this.m_BrushArea, start.X + 63 + 4, start.Y - 16, sfmtLeftBottom);
                    this.m_Printer.DrawLine(this.m_PenArea, start.X + 28 + 4, start.Y, start.X + 102 + 4, start.Y);
                    this.m_Printer.DrawString("(пiпдис керiвника виробничого пiдроздiлу", fnt1, this.m_BrushArea, start.X + 67 + 4, start.Y + 0.5F, sfmtCenterTop);
                    this.m_Printer.DrawString("(начальника вiддiлення поштового зв'язку))", fnt1, this.m_BrushArea, start.X + 67 + 4, start.Y + 0.5F + 1.5F, sfmtCenterTop);
                    this.m_Printer.DrawRectangle(this.m_PenArea, start.X + 114 + 4, start.Y - 14, 14, 14);
                    this.m_Printer.DrawString("(вiдбиток календ. шт.", fnt1, this.m_BrushArea, start.X + 121.5F + 4, start.Y + 0.5F, sfmtCenterTop);
                    this.m_Printer.DrawString("мiсця вiдправляння", fnt1, this.m_BrushArea, start.X + 121.5F + 4, start.Y + 0.5F + 1.5F, sfmtCenterTop);
                    this.m_Printer.DrawString("повiдомлення)", fnt1, this.m_BrushArea, start.X + 121.5F + 4, start.Y + 4, sfmtCenterTop);
                    this.m_Printer.DrawString("Обведене жирною лiнiсю заповнюсться вiдправником", fnt1, this.m_BrushArea, start.X + 5 + 4, start.Y + 11, sfmtLeftBottom);
                }
            }
            {
                // The recipient name goes on the "on the name of" line. The address, with any note
                // in parentheses, goes on the "at the address" line and the line below it. The
                // note-bracket rule is the same as on the other forms.
                s = m_Data.ToName.Trim();
                s = s.Replace(Separators, " ");
                float xContentBegin, xContentEnd;
                Font fContent; float WidthTextContent; float FontSizeTextContent; int CountCharInWrap;
                /* (1-я строка) */ {
                    // The name shrinks until it fits between the caption's width and l3 + l4 − 9,
                    // stopping at 7 pt, and is drawn on one line at (x + 27, origin.Y − 41).
                    SizeF m = g.MeasureString("на iм'я", m_FontArea); xContentBegin = m.Width;
                    xContentEnd = metrics.l3 + metrics.l4 - 9;
                    fContent = m_Font;
                    {
                        SizeF sx = g.MeasureString(s, fContent); WidthTextContent = sx.Width; FontSizeTextContent = metrics.PositionsFont2;
                        while (WidthTextContent > xContentEnd - xContentBegin && FontSizeTextContent > 7) {
                            FontSizeTextContent--;
                            fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Regular, GraphicsUnit.Point);
                            SizeF sy = g.MeasureString(s, fContent);
                            WidthTextContent = sy.Width;
                        }

                        // Its bottom is 1 mm below the name line at start.Y − 42.
                        g.DrawString(s, fContent, Brushes.Black, start.X + 27, start.Y - 41, sfmtLeftBottom);
                        s = m_Data.ToAddr.Trim();
                        s = s.Replace(Separators, " ");
                        int s2 = s.Length + 1;
                        if (m_Data.NoteForAddress.Trim() != "") {
                            s = s + "(" + m_Data.NoteForAddress.Trim();
                        }

                        // Fixed limits: a two-line budget of 140 × 2 − 44.5 = 235.5 mm, with the
                        // first line wrapping at 95.5 mm.
                        xContentBegin = 44.5F;
                        xContentEnd = 140;
                        fContent = m_FontBold;
                        {
                            SizeF sz = g.MeasureString(s, fContent);
                            WidthTextContent = sz.Width;
                            FontSizeTextContent = metrics.PositionsFont2;
                            // Same 1 pt shrink with the 7 pt floor as the other address blocks.
                            while (WidthTextContent > xContentEnd * 2 - xContentBegin && FontSizeTextContent > 7) {
                                FontSizeTextContent--;
                                fContent = new Font("Verdana", FontSizeTextContent, FontStyle.Bold, GraphicsUnit.Point);
                                WidthTextContent = g.MeasureString(s, fContent).Width;
                            }
                            // The first line starts at x + 33, after the address caption, just
                            // under the line at start.Y − 34.
                            CountCharInWrap = CalcWrap(g, fContent, xContentEnd - xContentBegin, s);
                            s2 = s2 - CountCharInWrap;
                            if (CountCharInWrap == s.Length && m_Data.NoteForAddress.Trim() != "")

                            {
                                s += ")";
                                CountCharInWrap++;
                            }
                            g.DrawString(s.Substring(0, CountCharInWrap), fContent, Brushes.Black, start.X + 33, start.Y - 33, sfmtLeftBottom);
                            s = s.Substring(CountCharInWrap);
                            s = s.Replace(Separators, " ");
                            if (s != "") {
                                CountCharInWrap = CalcWrap(g, fContent, xContentEnd, s);
                                s2 = s2 - CountCharInWrap;
                                s = s.Substring(0, CountCharInWrap);
                                if (m_Data.NoteForAddress.Trim() != "" && s2 < 0)

                                {
                                    s += ")";
                                }
                                // The second line wraps at 140 mm and sits at origin.Y − 26, 1 mm
                                // below the line at start.Y − 27.
                                g.DrawString(s, fContent, Brushes.Black, start.X + 12, origin.Y - 68.50F + 42.50F, sfmtLeftBottom);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True when both sides are printed and the item is any Form119 variant or a selected
        /// two-page custom blank. The &amp;&amp; inside binds tighter than ||, so the custom-blank
        /// checks form one term, and the outer parentheses apply the m_allPage test to the whole
        /// group.
        /// </summary>
        public bool Print2PagesPerEnvelope(EnvelopeSize envelope) {
            return (envelope == EnvelopeSize.Form119 || envelope == EnvelopeSize.Form119_new || envelope == EnvelopeSize.Form119_ua || envelope == EnvelopeSize.Form119_Kamch || envelope == EnvelopeSize.Form119_Irkutsk || GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentIndex >= 0 && GALRIRIX.PrintEnvelope.CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2) && m_allPage;
        }

        #endregion
    }
}
