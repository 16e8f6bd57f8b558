/*
 * Font choice defaulting to Times New Roman at size 10; the byte size admits 0 to 255 with no
 * range check.
 */
namespace OBVEVO.Domain.ManagerReportPreview
{
    public class FontModel
    {
        public const CustomeFontType DEFAULT_FONT_TYPE = CustomeFontType.TimesNewRoman;
        public const byte DEFAULT_SIZE = 10;

        public CustomeFontType FontType { get; set; } = DEFAULT_FONT_TYPE;
        public byte Size { get; set; } = DEFAULT_SIZE;
    }
}
