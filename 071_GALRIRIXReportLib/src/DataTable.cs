/*
 * Describes a report table as a list of rows, where each row is a list of CellRow cells. Each cell
 * carries text, font, bold and italic values, alignment, line and merge settings, an optional
 * bitmap and a width. These types only store values, and nothing here reads them to lay out or
 * draw a table. Columns is set separately and is not checked against the length of any row.
 */
using System.Collections.Generic;
using System.Drawing;

namespace GALRIRIX.ReportLib
{
    public class DataTable
    {
        /// <summary>
        /// The outer list holds the rows in order and each inner list holds the cells of one row.
        /// The constructor starts it empty, but the setter lets a caller swap in another list,
        /// including null.
        /// </summary>
        private List<List<CellRow>> _rows;
        /// <summary>
        /// Column count supplied by callers; it stays 0 until assigned.
        /// </summary>
        private int _columns;

        public List<List<CellRow>> Rows
        {
            get
            {
                return _rows;
            }
            set
            {
                _rows = value;
            }
        }

        public int Columns
        {
            get
            {
                return _columns;
            }
            set
            {
                _columns = value;
            }
        }


     

        public DataTable()
        {
            Rows = new List<List<CellRow>>();
        }

    }


    public class CellRow
    {
        private Font _fontItem;
        /// <summary>
        /// Bold and italic are stored as int, not bool. The code here gives no meaning to
        /// particular values and only holds what a constructor or setter receives.
        /// </summary>
        private int _boldTextItem;
        private int _italicTextItem;
        private string _textItem;
        private ContentAlignment _alignment;
        private bool _drawingLine;
        private bool _drawingAllLines;
        /// <summary>
        /// Neither constructor sets FileLogo, so it stays null unless assigned through the
        /// property.
        /// </summary>
        private Bitmap _fileLogo;
        private bool _mergeAllCells;
        /// <summary>
        /// The first constructor fixes this at 0; the second passes the caller's count through
        /// unchanged.
        /// </summary>
        private int _mergeRows;
        private float _columnWidth;
        
        public Font FontItem
        {
            get
            {
                return _fontItem;
            }
            set
            {
                _fontItem = value;
            }
        }

        public int BoldTextItem
        {
            get
            {
                return _boldTextItem;
            }
            set
            {
                _boldTextItem = value;
            }
        }

        public int ItalicTextItem
        {
            get
            {
                return _italicTextItem;
            }
            set
            {
                _italicTextItem = value;
            }
        }

        public string TextItem
        {
            get
            {
                return _textItem;
            }
            set
            {
                _textItem = value;
            }
        }

        public ContentAlignment Alignment
        {
            get
            {
                return _alignment;
            }
            set
            {
                _alignment = value;
            }
        }

        public bool DrawingLine
        {
            get
            {
                return _drawingLine;
            }
            set
            {
                _drawingLine = value;
            }
        }

        public bool DrawingAllLines
        {
            get
            {
                return _drawingAllLines;
            }
            set
            {
                _drawingAllLines = value;
            }
        }

        public Bitmap FileLogo
        {
            get
            {
                return _fileLogo;
            }
            set
            {
                _fileLogo = value;
            }
        }

        public bool MergeAllCells
        {
            get
            {
                return _mergeAllCells;
            }
            set
            {
                _mergeAllCells = value;
            }
        }

        public int MergeRows
        {
            get
            {
                return _mergeRows;
            }
            set
            {
                _mergeRows = value;
            }
        }

        public float ColumnWidth
        {
            get
            {
                return _columnWidth;
            }
            set
            {
                _columnWidth = value;
            }
        }

        /// <summary>
        /// Constructor for a simple cell: DrawingLine comes from its argument, while
        /// DrawingAllLines is fixed to false, MergeRows to 0 and ColumnWidth to 0.
        /// </summary>
        public CellRow(string text, Font font, int bold, int italic, ContentAlignment align, bool drawingLine, bool mergeCell)
        {
            TextItem = text;
            FontItem = font;
            BoldTextItem = bold;
            ItalicTextItem = italic;
            Alignment = align;
            DrawingLine = drawingLine;
            DrawingAllLines = false;
            MergeAllCells = mergeCell;
            MergeRows = 0;
            ColumnWidth = 0;
            
            
        }

        /// <summary>
        /// Constructor that takes drawingAllLines, a row merge count and a width instead. It never
        /// sets DrawingLine, so that stays false. The mergeColumn argument fills MergeAllCells.
        /// </summary>
        public CellRow(string text, Font font, int bold, int italic, ContentAlignment align, 
            bool drawingAllLines, bool mergeColumn, int mergeRow, float cellWidth)
        {
            TextItem = text;
            FontItem = font;
            BoldTextItem = bold;
            ItalicTextItem = italic;
            Alignment = align;
            DrawingAllLines = drawingAllLines;
            MergeAllCells = mergeColumn;
            MergeRows = mergeRow;
            ColumnWidth = cellWidth;

        }

    }
}
