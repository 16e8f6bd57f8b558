namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает копировать данные персоны</summary>
    internal class ContactCopier
    {
        /// <summary>Копирует атрибуты (поля) одной записи о персоне в другую</summary>
        /// <param name="pSrc">Исходная запись, из которой надо скопировать данные</param>
        /// <param name="pDest">Запись, в которую надо скопировать данные</param>
        public static void CopyContact(IPersonRecord pSrc, IPersonRecord pDest)
        {
            // All four profile fields are overwritten, including null values.
            pDest.Surname = pSrc.Surname;
            pDest.GivenName = pSrc.GivenName;
            pDest.BirthDate = pSrc.BirthDate;
            pDest.MiddleName = pSrc.MiddleName;
        }
    }
}
