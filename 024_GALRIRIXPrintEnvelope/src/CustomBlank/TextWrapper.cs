/*
 * Fits a text into the line slots of a field specification by shrinking the font until the text
 * fits. Wrap starts at MaxFontHeight and steps down by _Precision. On each pass it normalizes the
 * source with PrepText, splits it into blocks by word, character or line, and builds a new font.
 * WrapBloks then fills the enabled slots greedily, measuring widths with the printer. Below
 * MinFontHeight, Wrap retries once with the extra locations added, or else forces the leftover
 * blocks into the normal lines. The results are Lines, keyed by line location, and Font, which
 * this object owns and disposes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Drawing.Imaging;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	public class TextWrapper : IDisposable
	{
		/// <summary>
		/// Supplies font limits, font name and style, and the normal and extra line locations.
		/// </summary>
		private IFieldSpecification _Field;
		/// <summary>
		/// Used only to measure string widths against each location's Length.
		/// </summary>
		private IPrinter _Printer;
		private Font _Font;

		#region "Constructors & Deconstructors"

		/// <summary>
		/// Releases the font left by the last Wrap pass.
		/// </summary>
		public void Dispose()
		{
			SafeDisposeFont();
		}

		/// <summary>
		/// Nulling the field makes a second call a no-op.
		/// </summary>
		private void SafeDisposeFont()
		{
			if (_Font != null)
			{
				_Font.Dispose();
				_Font = null;
			}
		}

		/// <summary>
		/// Null before the first Wrap that has text, and after Dispose; the next Wrap pass disposes
		/// it.
		/// </summary>
		public Font Font 
		{
			get { return _Font; }
		}

		/// <summary>
		/// Maps each ITextLineLocation to the text placed on it; slots not reached during a pass
		/// have no entry.
		/// </summary>
		public Hashtable Lines
		{
			get{return _Lines;}
			set{_Lines = value;}
		}

		#endregion

		#region "Private Fields"

		private string _Source = string.Empty;
		/// <summary>
		/// Step in font units, which are millimetres through BuildFont. Example: max 5, min 3 and
		/// step 0.1 give passes at 5.0, 4.9 and so on, down to about 3.0.
		/// </summary>
		private float _Precision = 0.1f;
		private Hashtable _Lines = new Hashtable();

		#endregion

		#region "Constructors"

		public TextWrapper(string text, float precision, IFieldSpecification field, IPrinter g)
		{
			_Source = text;
			_Precision = precision;
			_Field = field;
			_Printer = g;

		}

		#endregion

		#region "Public Methods"

		public void Wrap(WrapType type)
		{
			// Empty text leaves Lines and Font as they were.
			if (_Source == string.Empty)
				return;

			float currSize = _Field.MaxFontHeight;
			bool exit = false;

			ArrayList textSources = new ArrayList();

			// The first attempt uses only the enabled normal lines.
			foreach (ITextLineLocation loc in _Field.NormalLocation.Lines)
				if (loc.Enabled) textSources.Add(loc);

            while(!exit)
            {
                // Runs on every pass but is stable, since the added spaces are collapsed again.
                PrepText(type);
                Queue bloks = new Queue();
                
                switch(type)
                {
                    case WrapType.Word: bloks = new Queue(_Source.Split(' ')); break;
                    // Character mode queues boxed chars, so WrapBloks calls ToString on each
                    // block.
                    case WrapType.Char: bloks = new Queue(_Source.ToCharArray()); break;
                    case WrapType.Line: bloks = new Queue(_Source.Split('\n')); break;
                }
				
				// The previous pass's font is disposed before the replacement is built.
				SafeDisposeFont();

				_Font = BuildFont(_Field.FontName, currSize, _Field.Bold, _Field.Italic);

				// WrapBloks dequeues what it places, so the blocks left in the queue are those
				// that did not fit.
				_Lines = WrapBloks(bloks, textSources, type);
				currSize = currSize - _Precision;
				
				// Every block fitted; Font keeps the size that fitted, even though currSize has
				// already been decremented.
				if(bloks.Count == 0)
				    exit = true;

					if (currSize < _Field.MinFontHeight)
					{
						// Taken at most once: after the switch, textSources holds all extra and
						// normal lines, so the count test fails.
						if (bloks.Count != 0 && _Field.ExtraLocation.Lines.Count > 0
							&& textSources.Count != _Field.ExtraLocation.Lines.Count + _Field.NormalLocation.Lines.Count)
						{
							// Extra lines come first and are not filtered by Enabled here;
							// WrapBloks skips disabled ones itself.
							textSources = new ArrayList(_Field.ExtraLocation.Lines);
							textSources.AddRange(_Field.NormalLocation.Lines);
							currSize = _Field.MaxFontHeight;
						}
						else
						{
							exit = true;

							// Line mode resumes after the first normal line found in the result,
							// or on it if its text is empty. Each leftover line then goes into the
							// next slot, and lines beyond the last slot are dropped.
							if (type == WrapType.Line)
							{
								int index = 0;
								if (_Lines.Count > 0)
								{
									ITextLineLocation keyFirst = null;
									foreach (ITextLineLocation loc in _Field.NormalLocation.Lines)
										if (_Lines.ContainsKey(loc)) { keyFirst = loc; break; }
									index = keyFirst == null ? 0 : _Field.NormalLocation.Lines.IndexOf(keyFirst);
									if (keyFirst != null && (string)_Lines[keyFirst] != string.Empty)
										index++;
								}

								while (bloks.Count > 0)
								{
									if (index >= _Field.NormalLocation.Lines.Count)
										break;
									ITextLineLocation line = _Field.NormalLocation.Lines[index] as ITextLineLocation;
									if (!_Lines.ContainsKey(line))
										_Lines.Add(line, string.Empty);
									string    s = (string)_Lines[line];
									s += " " + bloks.Dequeue();
									Lines[line] = s.Trim();
									if (index < _Field.NormalLocation.Lines.Count)
										index++;
								}
							}
							else
							{
								// Each leftover block is appended to the first normal line holding
								// an empty string, or else to the last normal line.
								while (bloks.Count > 0)
								{
									// When nothing fitted at all, the first normal line is seeded
									// so there is a slot to append to.
									if (_Lines.Count == 0)
										_Lines.Add(_Field.NormalLocation.Lines[0], string.Empty);

									int index = 0;
									while (index < _Field.NormalLocation.Lines.Count - 1 && (string)_Lines[_Field.NormalLocation.Lines[index]] != string.Empty)
										index++;

									string s = (string)_Lines[_Field.NormalLocation.Lines[index]];
									s += " " + bloks.Dequeue();

									Lines[_Field.NormalLocation.Lines[index]] = s.Trim();
								}
							}
						}
					}
            }
        }
		#endregion

		#region "Private Methods"

		/// <summary>
		/// "a,b.c" becomes "a, b. c". Word and Char modes turn CRLF into a space; Line mode keeps
		/// line breaks as \n and trims the ends.
		/// </summary>
		private void PrepText(WrapType type)
		{
			switch (type)
			{
				case WrapType.Word:
				case WrapType.Char:
					_Source = _Source.Replace("\r\n", " ").Replace(",", ", ").Replace(".", ". ");
					while (_Source.IndexOf("  ") != -1)
                        _Source = _Source.Replace("  ", " ");
					break;
				case WrapType.Line:
					_Source = _Source.Replace("\r\n", "\n").Replace(",", ", ").Replace(".", ". ").Trim();
					while (_Source.IndexOf("  ") != -1)
                        _Source = _Source.Replace("  ", " ");
					break;
			}
		}

		/// <summary>
		/// For each enabled location, blocks are appended while the measured width stays below
		/// location.Length. In Word and Char modes, a block that does not fit closes the location
		/// and moves on. In Line mode each location takes at most one block, and one that does not
		/// fit ends the whole result early.
		/// </summary>
		private Hashtable WrapBloks(Queue bloks, IList textLocations, WrapType wrap)
		{
			bool checkNewLine = (wrap == WrapType.Line);
			Hashtable result = new Hashtable();

			foreach (ITextLineLocation location in textLocations)
			{
				if (location.Enabled)
				{
					string s = string.Empty;

					while (bloks.Count != 0)
						if (_Printer.MeasureString(Concat(s, bloks.Peek().ToString(), wrap), _Font).Width < location.Length)
						{
							s = Concat(s, bloks.Dequeue().ToString(), wrap);
							if (checkNewLine)
								break;
						}
						else
							if (!checkNewLine)
								break;
							else
								return result;

					result.Add(location, s);
				}
			}
			return result;
		}
		
		/// <summary>
		/// Concat("Moscow", " st. ", Word) gives "Moscow st.", and Concat("", " x ", Word) gives
		/// "x".
		/// </summary>
		private string Concat(string l, string r, WrapType wrap)
		{
			if (wrap == WrapType.Char)
				return l + r;

			if (l == string.Empty)
				return r.Trim();
			
			if (l[l.Length-1] != ' ')			
				return l + " " + r.Trim();
			else
				return l + r.Trim();
		}

		/// <summary>
		/// Bold and italic combine; the size is in millimetres.
		/// </summary>
		private Font BuildFont(string fontName, float size, bool bold, bool italic)
		{
			FontStyle	style = FontStyle.Regular;
	
			if (bold)
				style = FontStyle.Bold;
	
			if (italic)
				style = FontStyle.Italic;
	
			if (bold && italic)
				style = FontStyle.Bold | FontStyle.Italic;
	
			return new Font(fontName, size, style, GraphicsUnit.Millimeter);
		}

		#endregion
	}
}
