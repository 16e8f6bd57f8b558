using App.Import2;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными утвержденного арбитражного управляющего</summary>
    public class ListCopier
    {
        /// <summary>Копирует атрибуты (поля) одного утвержденного арбитражного управляющего в другого арбитражного управляющего</summary>
        /// <param name="pSrc">Исходный арбитражный управляющий, из которого надо скопировать данные</param>
        /// <param name="pDest">Арбитражный управляющий, в который надо скопировать данные</param>
        public static void CopyList(IListProvider pSrc, IListProvider pDest)
        {
            // The destination list is cleared first, so the result mirrors the source. The items
            // themselves are added as the same objects and are not cloned.
            pDest.GetProcessedCount().Clear();
            foreach (IDisplayTextProvider pItem in pSrc.GetProcessedCount())
            {
                pDest.GetProcessedCount().Add(pItem);
            }
        }
    }
}
