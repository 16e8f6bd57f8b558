using System.Windows.Forms;
namespace OBVEVO.Domain.ManagerReportPreview
{
    /// <summary>
    /// A new instance starts at DEFAULT_FONT_TYPE and DEFAULT_SIZE (10). Both can be overwritten
    /// freely.
    /// </summary>
    public class FontModel
    {
        /// <summary>
        /// Тип шрифта по умолчанию
        /// </summary>
        public const CustomeFontType DEFAULT_FONT_TYPE = CustomeFontType.TimesNewRoman;

        /// <summary>
        /// Размер шрифтв по умолчанию
        /// </summary>
        public const byte DEFAULT_SIZE = 10;

        /// <summary>
        /// Тип шрифта
        /// </summary>
        private CustomeFontType _fontType = FontModel.DEFAULT_FONT_TYPE;

        /// <summary>
        /// Размер шрифта
        /// </summary>
        private byte _size = FontModel.DEFAULT_SIZE;

        /// <summary>
        /// Тип шрифта
        /// </summary>
        public CustomeFontType FontType
        {
            // Any CustomeFontType value is accepted, including values outside the declared members
            // when cast from an int.
            get => this._fontType;
            set => this._fontType = value;
        }

        /// <summary>
        /// Размер шрифта
        /// </summary>
        public byte Size
        {
            // A byte, so the range is 0–255. Zero is accepted here and is not replaced by the
            // default.
            get => this._size;
            set => this._size = value;
        }
    }
}
