using App.Controls;
using App.Forms3;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с бухгалтером</summary>
    internal class ItemListCopier
    {
        /// <summary>Копирует список бухгалтеров одного объекта в другой объект</summary>
        /// <param name="pSrc">Исходный объект, из которого надо скопировать данные</param>
        /// <param name="pDest">Объект, в который надо скопировать данные</param>
        public static void CopyItemList(ISettingsNode pSrc, ISettingsNode pDest)
        {
            // Children on the destination must not be null. The source list may be null, and
            // then the destination is left empty.
            pDest.Children.Clear();

            if (pSrc.Children != null)
            {
                foreach (IRecordView pszAccountant_Src in pSrc.Children)
                {
                    // Each copy is a new child linked to the destination, so the parent link
                    // points to the new owner and not to the source.
                    IRecordView pszAccountant = new ParentLink(pDest as IReportable2);
                    ItemCopier.CopyItem(pszAccountant_Src, pszAccountant);

                    pDest.Children.Add(pszAccountant);
                }
            }
        }
    }
}
