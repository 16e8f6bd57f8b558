/*
 * Event argument classes for the text column's hooks. The base class carries the row, the column
 * index and the CurrencyManager. The format arguments carry an optional font, brushes and text,
 * with flags telling the painter to dispose them. The edit-state arguments start read-only, so
 * editing is refused unless a handler clears the flag. The commit and changing arguments carry a
 * value that a handler may replace before it is used.
 */
using System;

using System.Windows.Forms;
using System.Drawing;

namespace OBVEVO.Common.CS.Grid {
	public class DataGridCellEventArgs : System.EventArgs {
		protected int _ColNum;
		protected int _RowNum;

		protected  CurrencyManager _Source;

    public DataGridCellEventArgs(int row, int col, CurrencyManager src) {
			_RowNum = row;
			_ColNum = col;
			_Source = src;
		}

    public int Column {
			get {return _ColNum;}
			set {_ColNum = value;}
		}

		public int Row {
			get {return _RowNum;}
			set {_RowNum = value;}
		}

		public CurrencyManager Source {
			get {return _Source;}
		}
	}

  public class DataGridFormatCellEventArgs : DataGridCellEventArgs {
		private Font font;
		private Brush backBrush;
		private Brush foreBrush;

		/// <summary>
		/// When a flag is set, the column's Paint disposes the matching object after drawing, so
		/// only set it together with a non-null object.
		/// </summary>
		private bool fontDispose;
		private bool backDispose;
		private bool foreDispose;

		private bool useBase;
		private object cellValue;
		private string txt;

    public DataGridFormatCellEventArgs(int row, int col, 
      object cellValue, CurrencyManager src)
      : 
      base(row, col, src)	{
			font = null;
			backBrush = null;
			foreBrush = null;

			fontDispose = false;
			backDispose = false;
			foreDispose = false;
			// Base drawing is the default, but it is still skipped when custom text or a font is
			// supplied.
			useBase = true;

			this.cellValue = cellValue;
			// Paint treats String.Empty as meaning no custom text.
			txt = String.Empty;
		}

    public Font TextFont {
			get {return font;}
			set {font = value;}
		}

		public Brush BackBrush {
			get {return backBrush;}
			set {backBrush = value;}
		}

		public Brush ForeBrush {
			get {return foreBrush;}
			set {foreBrush = value;}
		}

		public bool TextFontDispose {
			get {return fontDispose;}
			set {fontDispose = value;}
		}

		public bool BackBrushDispose {
			get {return backDispose;}
			set {backDispose = value;}
		}

		public bool ForeBrushDispose {
			get {return foreDispose;}
			set {foreDispose = value;}
		}

		public bool UseBaseClassDrawing {
			get {return useBase;}
			set {useBase = value;}
		}

		public object CurrentCellValue {
			get {return cellValue;}
		}

		public string Text {
			get {return txt;}
			set {txt = value;}
		}
	}

  public class DataGridCellEditStateEventArgs : DataGridCellEventArgs {
		object cellValue;
		bool isReadOnly;

		public object CurrentCellValue {
			get {return cellValue;}
		}

		public bool ReadOnly {
			get {return isReadOnly;}
			set {isReadOnly = value;}
		}

    public DataGridCellEditStateEventArgs(int row, int col, 
      object cellValue, CurrencyManager src) 
      : base(
      row, col, src) {
			this.cellValue = cellValue;
			// The default is true, so a column with no handler, or a handler that leaves this
			// alone, never enters edit mode.
			isReadOnly = true;
		}
	}

	public class DataGridCellValueCommitEventArgs : DataGridCellEventArgs {
		private string txt;

		public string Value {
			get {return txt;}
			set {txt = value;}
		}

    public DataGridCellValueCommitEventArgs(int row, int col, 
      CurrencyManager src, string value) :
      base(row, col, src)	{
			// A commit handler may replace this text, and the column writes it back to the TextBox
			// before committing.
			this.txt = value;
		}
	}

	public class DataGridCellValueChangingEventArgs : DataGridCellEventArgs {
		private object val;

		public object Value {
			get {return val;}
			set {val = value;}
		}

    public DataGridCellValueChangingEventArgs(int row, int col, 
      CurrencyManager src, object value) :
      base(row, col, src)	{
			this.val = value;
		}
	}
}
