namespace App.Appointments
{
    /// <summary>
    /// Класс таблица с данными
    /// </summary>
    public class CellGrid
    {
        /// <summary>
        /// Группы ячеек
        /// </summary>
        private System.Collections.Generic.List<System.Collections.Generic.List<TextCell>> _Groups;
        /// <summary>
        /// Максимальное количество символов в столбцах
        /// </summary>
        private int _PageWidth;

        /// <summary>
        /// Группы ячеек
        /// </summary>
        public System.Collections.Generic.List<System.Collections.Generic.List<TextCell>> Rows
        {
            get { return _Groups; }
            set { _Groups = value; }
        }

        /// <summary>
        /// Максимальное количество символов в столбцах
        /// </summary>
        public int RowCount
        {
            // RowCount returns the maximum characters per column, not the number of entries in
            // Rows; it is never derived from Rows.Count.
            get { return _PageWidth; }
            set { _PageWidth = value; }
        }

        public CellGrid()
        {
            // Rows starts as an empty list, so callers can add groups without a null check; the
            // setter can still replace it with null.
            Rows = new System.Collections.Generic.List<System.Collections.Generic.List<TextCell>>();
        }
    }

    /// <summary>
    /// Описывает свойства ячеек
    /// </summary>
    public class TextCell
    {
        /// <summary>
        /// Шрифт
        /// </summary>
        private System.Drawing.Font _LabelFont;

        /// <summary>
        /// Максимальное количество символов в ячейке
        /// </summary>
        private int _FormatWidth;

        /// <summary>
        /// Отступ с лева. В символах
        /// </summary>
        private int _LeftOffset;

        /// <summary>
        /// Текст ячейки
        /// </summary>
        private string _Text;

        /// <summary>
        /// Выравнивание ячейки
        /// </summary>
        private System.Drawing.ContentAlignment _Alignment;

        /// <summary>
        /// Перенос по слогам
        /// </summary>
        private bool _SplitWords;

        /// <summary>
        /// Пометка о необходимости подсчета общего итога по данным столбца
        /// </summary>
        private bool _NeedTotalOut;

        /// <summary>
        /// Пометка о необходимости вывода нижней черты ячейки в псевдографике
        /// </summary>
        private bool _IsFootLine;

        /// <summary>
        /// Картинка
        /// </summary>
        private System.Drawing.Bitmap _Picture;

        /// <summary>
        /// Является ли ячейка картинкой
        /// </summary>
        private bool _IsPicture;

        /// <summary>
        /// Отступ сверху. В строках
        /// </summary>
        private int _UpperOffset;

        /// <summary>
        /// Метод обработки значения ячейки
        /// </summary>
        private global::Documents.CellKind _RoutineType;

        /// <summary>
        /// Максимальное количество столбцов для параметров, в которые будут выводиться все таблицы.
        /// </summary>
        private int _ParamsMaxCountCol;

        /// <summary>
        /// Высота ячейки
        /// </summary>
        private float _FormatHeight;

        /// <summary>
        /// Свойство шрифта
        /// </summary>
        public System.Drawing.Font CellFont
        {
            get { return _LabelFont; }
            set { _LabelFont = value; }
        }

        /// <summary>
        /// Свойство количества символов
        /// </summary>
        public int Width
        {
            get { return _FormatWidth; }
            set { _FormatWidth = value; }
        }

        /// <summary>
        /// Свойство отступа с лева
        /// </summary>
        public int Height
        {
            // Height reads and writes the field holding the left offset in characters, not a
            // height; callers passing pLeftOffset end up here.
            get { return _LeftOffset; }
            set { _LeftOffset = value; }
        }

        /// <summary>
        /// Свойство текста ячейки
        /// </summary>
        public string Text
        {
            get { return _Text; }
            set { _Text = value; }
        }

        /// <summary>
        /// Свойство выравнивания
        /// </summary>
        public System.Drawing.ContentAlignment Alignment
        {
            get { return _Alignment; }
            set { _Alignment = value; }
        }

        /// <summary>
        /// Свойство переноса по слогам
        /// </summary>
        public bool IsBold
        {
            // IsBold is backed by the split-words field, so setting one always sets the other.
            get { return _SplitWords; }
            set { _SplitWords = value; }
        }

        /// <summary>
        /// Свойство для подсчета общего итога по данным столбца
        /// </summary>
        public bool IsItalic
        {
            // IsItalic shares its field with the column-total flag.
            get { return _NeedTotalOut; }
            set { _NeedTotalOut = value; }
        }

        /// <summary>
        /// Свойство необходимости рисования ячейки
        /// </summary>
        public bool IsUnderlined
        {
            // IsUnderlined shares its field with the foot-line flag used for pseudographic output.
            get { return _IsFootLine; }
            set { _IsFootLine = value; }
        }

        /// <summary>
        /// Свойство картинки
        /// </summary>
        public System.Drawing.Bitmap Icon
        {
            get { return _Picture; }
            set { _Picture = value; }
        }

        /// <summary>
        /// Свойство является ли ячейка картинкой 
        /// </summary>
        public bool IsHidden
        {
            // IsHidden shares its field with the is-picture flag.
            get { return _IsPicture; }
            set { _IsPicture = value; }
        }

        /// <summary>
        /// Свойство отступа сверху
        /// </summary>
        public int Spacing
        {
            // Spacing holds the top offset in lines.
            get { return _UpperOffset; }
            set { _UpperOffset = value; }
        }

        /// <summary>
        /// Свойство метода обработки значения ячейки
        /// </summary>
        public global::Documents.CellKind Kind
        {
            get { return _RoutineType; }
            set { _RoutineType = value; }
        }

        /// <summary>
        /// Свойство максимального количества столбцов для параметров
        /// </summary>
        public int Rotation
        {
            // Rotation holds the maximum parameter column count, not an angle.
            get { return _ParamsMaxCountCol; }
            set { _ParamsMaxCountCol = value; }
        }

        /// <summary>
        /// Свойство высоты ячейки
        /// </summary>
        public float Scale
        {
            // Scale holds the cell height as a float.
            get { return _FormatHeight; }
            set { _FormatHeight = value; }
        }

        /// <summary>
        /// Конструктор с параметрами.
        /// </summary>
        /// <param name="pValue"></param>
        /// <param name="pFont"></param>
        /// <param name="pWidth"></param>
        /// <param name="pLeftOffset"></param>
        /// <param name="pDirection"></param>
        /// <param name="pSplitWords"></param>
        /// <param name="pNeedTotalOut"></param>
        public TextCell(string pValue, System.Drawing.Font pFont, int pWidth, int pLeftOffset, 
            System.Drawing.ContentAlignment pDirection, bool pSplitWords, bool pNeedTotalOut)
        {
            // This overload stores pSplitWords in IsBold and pNeedTotalOut in IsItalic; IsHidden
            // is forced to false, and Kind, Rotation and IsUnderlined keep their defaults.
            Text = pValue;
            CellFont = pFont;
            Width = pWidth;
            Height = pLeftOffset;
            Alignment = pDirection;
            IsBold = pSplitWords;
            IsItalic = pNeedTotalOut;
            IsHidden = false;
            Spacing = 0;
            Scale = 0F;
        }

        /// <summary>
        /// Конструктор с параметрами.
        /// </summary>
        /// <param name="pValue"></param>
        /// <param name="pFont"></param>
        /// <param name="pWidth"></param>
        /// <param name="pLeftOffset"></param>
        /// <param name="pDirection"></param>
        /// <param name="pSplitWords"></param>
        /// <param name="pNeedTotalOut"></param>
        /// <param name="pParamsMaxCountCol"></param>
        /// <param name="pFormatHeight"></param>
        public TextCell(string pValue, System.Drawing.Font pFont, int pWidth, int pLeftOffset,
            System.Drawing.ContentAlignment pDirection, bool pSplitWords, bool pNeedTotalOut,
            int pParamsMaxCountCol, float pFormatHeight,
            global::Documents.CellKind pRoutineType = global::Documents.CellKind.нет)
        {
            Text = pValue;
            CellFont = pFont;
            Width = pWidth;
            Height = pLeftOffset;
            Alignment = pDirection;
            // As in the first overload, pSplitWords goes to IsBold and pNeedTotalOut to IsItalic;
            // pParamsMaxCountCol lands in Rotation and pFormatHeight in Scale.
            IsBold = pSplitWords;
            IsItalic = pNeedTotalOut;
            Rotation = pParamsMaxCountCol;
            Scale = pFormatHeight;
            // Kind defaults to CellKind.нет when the caller omits pRoutineType.
            Kind = pRoutineType;
        }

        /// <summary>
        /// Конструктор с параметрами.
        /// </summary>
        /// <param name="pValue"></param>
        /// <param name="pFont"></param>
        /// <param name="pWidth"></param>
        /// <param name="pLeftOffset"></param>
        /// <param name="pDirection"></param>
        /// <param name="pSplitWords"></param>
        /// <param name="pNeedTotalOut"></param>
        /// <param name="pParamsMaxCountCol"></param>
        /// <param name="pFormatHeight"></param>
        public TextCell(System.Drawing.Font pFont, string pValue, int pWidth, int pLeftOffset,
            System.Drawing.ContentAlignment pDirection, bool pSplitWords, int pNeedTotalOut,
            int pParamsMaxCountCol, float pFormatHeight)
        {
            // Font comes first in this overload, so it differs from the others by parameter order
            // and by int pNeedTotalOut; that int is stored in Rotation, IsHidden stays false and
            // Kind keeps its default.
            Text = pValue;
            CellFont = pFont;
            Width = pWidth;
            Height = pLeftOffset;
            Alignment = pDirection;
            IsBold = pSplitWords;
            Rotation = pNeedTotalOut;
            Spacing = pParamsMaxCountCol;
            Scale = pFormatHeight;
        }

        /// <summary>
        /// Конструктор с параметрами для псевдографического вывода.
        /// </summary>
        /// <param name="pValue"></param>
        /// <param name="pFont"></param>
        /// <param name="pDirection"></param>
        /// <param name="pIsFootLine"></param>
        public TextCell(string pValue, System.Drawing.Font pFont, System.Drawing.ContentAlignment pDirection, bool pIsFootLine)
        {
            // Only text, font, alignment and IsUnderlined are set; Width, Height, Spacing and
            // Scale stay 0, IsBold, IsItalic and IsHidden stay false, and Icon stays null.
            Text = pValue;
            CellFont = pFont;
            Alignment = pDirection;
            IsUnderlined = pIsFootLine;
        }
    }
}
