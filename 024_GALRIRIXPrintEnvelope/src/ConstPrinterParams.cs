using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Drawing.Printing;
using System.Collections;
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Принтер с постоянными настройками.
	/// </summary>
	public class ConstPrinterParams: IPrinterParams
	{
		/// <summary>
		/// The Sniffer subclass overwrites these fields with the answers from the printer it wraps,
		/// so SaveToText writes what the printer actually reported.
		/// </summary>
		protected bool						_IsRealPrinter;
		protected PaperSize					_PaperSize;
		protected RectangleF				_PrintableArea;
		protected ArrayList					_PaperSizes = new ArrayList();
		protected ArrayList					FontsMetrics = new ArrayList();

		/// <summary>
		/// Returns the first recorded metrics whose font FontMetrics.FontsAreTheSame treats as
		/// equal, or null when none matches, which callers treat as "not recorded".
		/// </summary>
		internal FontMetrics FindFontMetrics(Font font)
		{
			foreach(FontMetrics fm in FontsMetrics)
			{
				if (FontMetrics.FontsAreTheSame(font, fm.font))
					return fm;
			}
			return null;
		}

		/// <summary>
		/// Очистка объекта.
		/// </summary>
		public void Clear()
		{
			// Only the lists and the current paper size are reset; IsRealPrinter and PrintableArea
			// keep their values.
			_PaperSizes.Clear();
			_PaperSize = null;
			FontsMetrics.Clear();
		}

#region IPrinterParams Members

		// IPrinterParams Members

		/// <summary>
		/// Указывает, является ли принтер физическим.
		/// </summary>
		/// <value>Истина, если принтер физический.</value>
		public virtual bool IsRealPrinter
		{
			get{ return _IsRealPrinter; }
		}

		/// <summary>
		/// Получить список доступных размеров бумаги.
		/// </summary>
		/// <value>Список <see cref="PaperSize">размеров бумаги</see></value>
		public virtual IEnumerable PaperSizes
		{
			get{ return _PaperSizes; }
		}

		/// <summary>
		/// Размер заправленной бумаги.
		/// </summary>
		/// <value>Размер бумаги, заправленной в принтер.</value>
		public virtual PaperSize PaperSize
		{
			get{ return _PaperSize; }
		}

		/// <summary>
		/// Область печати для текущих параметров принтера и страницы.
		/// </summary>
		/// <seealso cref="System.Drawing.Printing.PrinterResolution">Разрешение принтера</seealso>
		/// <value>Область печати.</value>
		public virtual RectangleF PrintableArea
		{
			get{ return _PrintableArea; }
		}

		/// <summary>
		/// Измерить размер текста указанным шрифтом для текущих параметров принтера.
		/// </summary>
		/// <param name="text">Измеряемый текст.</param>
		/// <param name="font">Шрифт, который бы использовался для печати текста.</param>
		/// <returns>Размер текста (ширина и высота).</returns>
		public virtual SizeF MeasureString(string text, Font font)
		{
			FontMetrics fm = FindFontMetrics(font);
			if (fm != null)
			{
				// Lookup is by exact text, so a string that was never recorded falls through to
				// the fallback size.
				object o = fm.StringSizes[text];
				if (o != null)
					return (SizeF) o;
			}

			// Fallback for unrecorded text is two units per character by ten high, e.g. "Moscow"
			// gives 12 x 10.
			float w = text.Length * 2;
			float h = 10;
			return new SizeF(w, h);
		}

		/// <summary>
		/// Измерить высоту строки указанным шрифтом для текущих параметров принтера.
		/// </summary>
		/// <param name="font">Шрифт, который бы использовался для печати текста.</param>
		/// <returns>Высота строки.</returns>
		public virtual float GetHeight(Font font)
		{
			FontMetrics fm = FindFontMetrics(font);
			if (fm != null)
			{
				return fm.Height;
			}

			// For an unrecorded font the height comes from the font itself, not from any printer.
			return font.GetHeight();
		}

#endregion

		// IPrinterParamsSaveLoadToFile Members

		private void SavePaperSizeToFile(TextWriter writer, string prefix, PaperSize ps)
		{
			// A null paper size still writes all three keys, with a placeholder value, so the
			// block keeps its shape.
			if (ps == null)
			{
				writer.WriteLine("{0}.PaperName={1}", prefix, "paper_size_null");
				writer.WriteLine("{0}.Width={1}", prefix, "paper_size_null");
				writer.WriteLine("{0}.Height={1}", prefix, "paper_size_null");
				return;
			}
			writer.WriteLine("{0}.PaperName={1}", prefix, ps.PaperName);
			writer.WriteLine("{0}.Width={1}", prefix, ps.Width);
			writer.WriteLine("{0}.Height={1}", prefix, ps.Height);
		}

		/// <summary>
		/// Сохранить параметры принтера в текстовом формате.
		/// </summary>
		/// <remarks>Имеется в виду стандартный текстовый формат, то есть данные разделены между собой символами переводов строк.
		/// </remarks>
		/// <param name="writer">Куда записывать.</param>
		public void SaveToText(TextWriter writer)
		{
			// Format is one key=value per line, with blank lines separating groups; LoadFromFile
			// skips blank lines outside paper blocks.
			writer.WriteLine("IsRealPrinter={0}", _IsRealPrinter);
			writer.WriteLine("");
			
			writer.WriteLine("PrintableArea.Left={0}", _PrintableArea.Left);
			writer.WriteLine("PrintableArea.Top={0}", _PrintableArea.Top);
			writer.WriteLine("PrintableArea.Right={0}", _PrintableArea.Right);
			writer.WriteLine("PrintableArea.Bottom={0}", _PrintableArea.Bottom);
			writer.WriteLine("");

			// Size
			SavePaperSizeToFile(writer, "PaperSize", _PaperSize);
			writer.WriteLine("");

			// Sizes
			foreach(PaperSize ps in _PaperSizes)
			{
				// "--" has no '=', so the loader takes it as the start of a paper size block, and
				// the blank line written after the block ends it.
				writer.WriteLine("--");
				SavePaperSizeToFile(writer, "PaperSizeVariant", ps);
				writer.WriteLine("");
			}

			// Fonts
			foreach(FontMetrics fm in FontsMetrics)
			{
				fm.WriteToText(writer);
				writer.WriteLine();
			}
		}

		/// <summary>
		/// Сохранить параметры принтера в файл.
		/// </summary>
		/// <remarks>Используется текстовый формат.</remarks>
		/// <param name="filename">Файл, в который делается запись.</param>
		public void SaveToFile(string filename)
		{
			using(StreamWriter writer = new StreamWriter(filename, false, Encoding.Default))
				SaveToText(writer);
		}

		/// <summary>
		/// Splits at the first '=', so a value may itself contain '='; a line without '=' returns
		/// false and leaves both refs unchanged.
		/// </summary>
		internal static bool SplitNameValue(string line, ref string par_name, ref string par_value)
		{
			int i = line.IndexOf('=');
			if (i == -1)
				return false;
			
			par_name = line.Substring(0, i);
			par_value = line.Substring(i + 1);

			return true;
		}

		private void LoadFontFromFile(string name, StreamReader reader)
		{
			FontMetrics fm = FontMetrics.LoadFromFile(name, reader);
			FontsMetrics.Add(fm);
		}

		/// <summary>
		/// Reads until a blank line or end of file; unknown keys are ignored, and missing keys
		/// leave an empty name and zero size.
		/// </summary>
		private PaperSize LoadPageSize(StreamReader reader)
		{
			string line;
			string pname = "";
			string strval = "";
			string name = "";
			int w = 0;
			int h = 0;

			while((line = reader.ReadLine()) != null && line.Trim() != "")
			{
				if (!SplitNameValue(line, ref pname, ref strval))
					continue;
				switch(pname)
				{
					case "PaperSizeVariant.PaperName":
						name = strval;
						break;
					case "PaperSizeVariant.Width":
						w = int.Parse(strval);
						break;
					case "PaperSizeVariant.Height":
						h = int.Parse(strval);
						break;
				}
			}

			
			return new PaperSize(name, w, h);
		}

		/// <summary>
		/// Загрузить параметры принтера из файла.
		/// </summary>
		/// <remarks>Используется текстовый формат.</remarks>
		/// <param name="filename">Файл, из которого производится загрузка.</param>
		public void LoadFromFile(string filename)
		{
			// Uses the same Encoding.Default as SaveToFile, so non-ASCII paper and font names read
			// back as written.
			using(StreamReader reader = new StreamReader(filename, Encoding.Default))
			{
				string line;
				string name = "";
				string strval = "";

				float printableAreaLeft = 0;
				float printableAreaRight = 0;
				float printableAreaTop = 0;
				float printableAreaBottom = 0;

				string paperName = "";
				int paperWidth = 0;
				int paperHeight = 0;

				for(; (line = reader.ReadLine()) != null; )
				{
					if (line.Trim() == "")
						continue;
					
					// Lines without '=' other than "--" are ignored.
					if (!SplitNameValue(line, ref name, ref strval))
					{
						if (line == "--")
						{
							_PaperSizes.Add(LoadPageSize(reader));
						}
						continue;
					}

					switch(name)
					{
						case "IsRealPrinter":
							_IsRealPrinter = strval == "True";
							break;

						case "PrintableArea.Left":
							printableAreaLeft = float.Parse(strval);
							break;
						case "PrintableArea.Top":
							printableAreaTop = float.Parse(strval);
							break;
						case "PrintableArea.Right":
							printableAreaRight = float.Parse(strval);
							break;
						case "PrintableArea.Bottom":
							printableAreaBottom = float.Parse(strval);
							break;
							
						case "PaperSize.PaperName":
							if (strval != "paper_size_null")
								paperName = strval;
							break;
						case "PaperSize.Width":
							if (strval != "paper_size_null")
								paperWidth = int.Parse(strval);
							break;
						case "PaperSize.Height":
							if (strval != "paper_size_null")
								paperHeight = int.Parse(strval);
							break;

						// FontMetrics.LoadFromFile reads its own lines from the same reader, so
						// this loop resumes after the font block.
						case "Font.Name":
							LoadFontFromFile(strval, reader);
							break;
					}
				}

				// The file stores the right and bottom edges, so the size is their difference,
				// e.g. Left 0.25 and Right 8.25 give a width of 8.
				_PrintableArea = new RectangleF(printableAreaLeft, printableAreaTop, printableAreaRight - printableAreaLeft, printableAreaBottom - printableAreaTop);
				// The paper size is replaced only when a name was read. Loading appends to the
				// existing lists, so call Clear first for a fresh state.
				if (paperName != "")
					_PaperSize = new PaperSize(paperName, paperWidth, paperHeight);
			}
		}
	}
}
