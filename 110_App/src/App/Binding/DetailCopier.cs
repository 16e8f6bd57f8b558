namespace App.Binding
{
    internal class DetailCopier
    {
        /// <summary>Копирует текстовые атрибуты (поля) одного объекта в другой объект</summary>
        /// <param name="pSrc">Исходный объект, из которого надо скопировать данные</param>
        /// <param name="pDest">Объект, в который надо скопировать данные</param>
        public static void CopyDetail(ITextFields pSrc, ITextFields pDest)
        {
            // All five text fields are overwritten, including with null values.
            pDest.Header = pSrc.Header;
            pDest.Footer = pSrc.Footer;
            pDest.Subtitle = pSrc.Subtitle;
            pDest.Remarks = pSrc.Remarks;
            pDest.Notes = pSrc.Notes;
        }
    }
}
