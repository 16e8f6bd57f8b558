namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными бухгалтера</summary>
    internal class ItemCopier
    {
        /// <summary>Копирует атрибуты (поля) одного бухгалтера в другого бухгалтера</summary>
        /// <param name="pSrc">Исходный бухгалтер, из которого надо скопировать данные</param>
        /// <param name="pDest">Бухгалтер, в который надо скопировать данные</param>
        public static void CopyItem(IRecordView pSrc, IRecordView pDest)
        {
            // The sheet is assigned by reference, so the source and destination then share one
            // sheet object.
            pDest.Sheet(pSrc.Sheet());
            pDest.Title(pSrc.Title());
            pDest.Caption(pSrc.Caption());
        }
    }
}
