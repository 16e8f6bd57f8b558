/*
 * Turns drawing calls into readable text instead of pixels. PrinterOutToText implements
 * IPrinterOutput by writing one labelled block per call to a TextWriter that its subclasses
 * supply. PrinterOutToTextFile points that writer at a file and closes it in Dispose.
 * PrinterOutLogger buffers into a StringWriter, which SaveLog copies out and then empties. Graphic
 * state, clipping and rendering origin are not tracked, and numbers are formatted with the current
 * culture.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Вывод печати в виде текста.
	/// </summary>
	public abstract class PrinterOutToText: IPrinterOutput
	{
		/// <summary>
		/// Stays null until a subclass constructor assigns it, and every method writes to it, so a
		/// subclass must set it before any drawing call.
		/// </summary>
		protected TextWriter writer;

		// свойства принтера
		public Point RenderingOrigin
		{
			// The value is discarded, and there is no getter.
			set
			{
			}
		}

		public object SaveGraphicState()
		{			
			writer.Write("SaveGraphicState\r\n");
			// Null serves as the state token; RestoreGraphicState ignores its argument and only
			// logs the call.
			return null;
		}

		public void RestoreGraphicState(object state)
		{
			writer.Write("RestoreGraphicState\r\n");
		}

		public void ResetTransform()
		{
			writer.Write("ResetTransform\r\n");
		}
		
		public void DrawLine(Pen pen, float x1, float y1, float x2, float y2)
		{
			// {6} is a four-space indent. For example, a black pen of width 1 from (1,2) to (3,4)
			// writes the heading, then "    1,", "    2;", "    3,", "    4;", then "  Цвет:
			// Black" and "  Ширина: 1".
			writer.Write(string.Format("Линия\r\n  Координаты:\r\n{6}{0},\r\n{6}{1};\r\n{6}{2},\r\n{6}{3};\r\n  Цвет: {4}\r\n  Ширина: {5}\r\n", x1, y1, x2, y2, pen.Color.Name, pen.Width, "    "));
		}

		public void DrawLine(Pen pen, PointF pt1, PointF pt2)
		{
			writer.Write(string.Format("Линия\r\n  Координаты:\r\n{6}{0},\r\n{6}{1};\r\n{6}{2},\r\n{6}{3};\r\n  Цвет: {4}\r\n  Ширина: {5}\r\n", pt1.X, pt1.Y, pt2.X, pt2.Y, pen.Color.Name, pen.Width, "    "));
		}
		public void DrawString(string s, Font font, Brush brush, float x, float y, StringFormat format)
		{
			// Only the position, text and font are logged; the brush and format are not.
			writer.Write(string.Format("Строка\r\n  Координаты:\r\n{3}{0},\r\n{3}{1}\r\n  Текст: {2}\r\n  Размер шрифта:{4}\r\n  Имя шрифта:{5}\r\n", x, y, s, "    ", font.Size, font.Name));
		}
		public void DrawString(string s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format)
		{
			// Only the rectangle's X and Y are written; its width and height are dropped.
			writer.Write(string.Format("Строка\r\n  Координаты:\r\n{3}{0},\r\n{3}{1}\r\n  Текст: {2}\r\n  Размер шрифта:{4}\r\n  Имя шрифта:{5}\r\n", layoutRectangle.X, layoutRectangle.Y, s, "    ", font.Size, font.Name));
		}

		public void DrawRectangle(Pen pen, float x, float y, float width, float height)
		{
			// The pen's width is logged as the line thickness, but its colour is not.
			writer.Write(string.Format("Прямоугольник\r\n  Координаты:\r\n{5}{0},\r\n{5}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n  Толщина линии: {4}\r\n", x, y, width, height, pen.Width, "    "));
		}

		public void FillRectangle(Brush brush, float x, float y, float width, float height)
		{
			writer.Write(string.Format("ЗалитыйПрямоугольник\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n", x, y, width, height, "    "));
		}		

		public void FillEllipse(Brush brush, float x, float y, float width, float height)
		{
			writer.Write(string.Format("ЗалитыйЭлипс\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n", x, y, width, height, "    "));
		}

		public void DrawImage(Image image, float x, float y, float width, float height, bool Clarified)
		{
			// Neither the image content nor the Clarified flag is recorded.
			writer.Write(string.Format("Изображение\r\n  Координаты:\r\n{4}{0},\r\n{4}{1}\r\n  Ширина: {2}\r\n  Высота: {3}\r\n", x, y, width, height, "    "));
		}

		public void TranslateTransform(float dx, float dy)
		{
			writer.Write(string.Format("TranslateTransform {0}, {1}\r\n", dx, dy));
		}

		public void ScaleTransform(float sx, float sy)
		{
			writer.Write(string.Format("ScaleTransform {0}, {1}\r\n", sx, sy));
		}

		public void RotateTransform(float angle)
		{
			writer.Write(string.Format("RotateTransform {0}\r\n", angle));
		}

		public void RotateTransformNotAppend(float angle)
		{
			writer.Write(string.Format("RotateTransformNotAppend {0}\r\n", angle));
		}
		/// <summary>
		/// Writes the text as one line, so callers can insert markers between drawing blocks.
		/// </summary>
		public void Echo(string txt)
		{
			writer.Write(string.Format("{0}\r\n", txt));
		}

		public void DrawPolygon(Pen pen, PointF[] points)
		{
			// Each point is written on its own line as "X Y". An empty array writes just the
			// heading and the pen lines.
			writer.Write(string.Format("Полигон\r\n  Координаты\r\n"));
			foreach (PointF atPoint in points)
			{
				writer.Write(string.Format("    {0} {1}\r\n", atPoint.X, atPoint.Y));
			}
			writer.Write(string.Format("  Цвет: {0}\r\n  Ширина: {1}\r\n", pen.Color.Name, pen.Width));
		}

		public Region Clip
		{
			// Reads always return null and assignments are dropped, so clipping has no effect on
			// the text.
			get{ return null; }
			set{}
		}
		
		public void ResetClip()
		{
		}
	}

	public class PrinterOutToTextFile: PrinterOutToText, IDisposable
	{
		public void Dispose()
		{
			if (writer != null)
			{
				// The cast holds because InitFile, called from the constructor, is this class's
				// only assignment to writer; closing also flushes the file.
				StreamWriter w = (StreamWriter) writer;
				w.Close();
			}
		}
		
		public PrinterOutToTextFile(string fileName)
		{
			InitFile(fileName);
		}

		private void InitFile(string fileName)
		{
			// Passing false overwrites any existing file, and text is encoded with the system
			// default code page.
			writer = new StreamWriter(fileName, false, Encoding.Default);
		}
	}

	public class PrinterOutLogger: PrinterOutToText
	{
		public PrinterOutLogger()
		{
			// All output accumulates in memory until SaveLog empties it.
			writer = new StringWriter();
		}

		public void SaveLog(TextWriter awriter)
		{
			writer.Flush();

			awriter.Write(writer.ToString());
			StringWriter w = (StringWriter) writer;
			// Clearing the builder means the next SaveLog writes only what was drawn after this
			// call.
			w.GetStringBuilder().Length = 0;
		}

		public void SaveLog()
		{
			// сохранить лог печати
			if (writer != null)
			{
				// CodeBase is a URI, and LocalPath turns it into a file path. For example,
				// C:\app\X.dll gives the log file C:\app\X.dll.po.txt, overwritten on each call.
				Uri uri = new Uri(Assembly.GetExecutingAssembly().CodeBase);
				string path = uri.LocalPath;
			
				using(StreamWriter fw_printer = new StreamWriter(path + ".po.txt", false, Encoding.Default))
				{
					SaveLog(fw_printer);
				}
			}
		}
	}
}
