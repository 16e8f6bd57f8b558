/*
 * Writes a delimiter between fields appended to one or two StringBuilders: the first call to
 * SafeAppendDelimiter only clears the first-field flag, and each later call appends the delimiter.
 * Calling it before each of a, b and c yields a,b,c.
 */
using System.Text;

namespace OBVEVO.Common.CS.DataMap
{
	public class Delimitator
	{
		protected string _delimiter;
		protected StringBuilder _text1;
		protected StringBuilder _text2;
		protected bool _is_first_field;

		public Delimitator(StringBuilder text,string delimiter)
		{
			_text1 = text;
			_is_first_field = true;
			_delimiter = delimiter;
		}

        public Delimitator(StringBuilder text1, StringBuilder text2, string delimiter)
        {
            _text1 = text1;
            _text2 = text2;
            _is_first_field = true;
            _delimiter = delimiter;
        }

		public void SafeAppendDelimiter()
		{
			if(_is_first_field)
			{
				_is_first_field = false;
				return;
			}
			_text1.Append(_delimiter);
			// The second builder is optional; the one-builder constructor leaves it null.
			if(_text2!=null)
				_text2.Append(_delimiter);
		}

		public bool IsFirstField
		{
			get { return _is_first_field; }
		}
	}
}
