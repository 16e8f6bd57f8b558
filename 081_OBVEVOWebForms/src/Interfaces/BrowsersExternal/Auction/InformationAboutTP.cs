namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
{
    public class Информация_о_технической_поддержке
    {
        /// <summary>
        /// Если true, то установленна триальная версия
        /// </summary>
        public bool Используется_триальная_версия;
        /// <summary>
        /// Адрес для информационных рассылок
        /// </summary>
        public string Электронный_адрес_информационный;
        /// <summary>
        /// Адрес для тех. поддержки
        /// </summary>
        public string Электронный_адрес_технической_поддержки;
        /// <summary>
        /// Телефонные номера
        /// </summary>
        public string[] Телефонные_номера_технической_поддержки;
    }
}
