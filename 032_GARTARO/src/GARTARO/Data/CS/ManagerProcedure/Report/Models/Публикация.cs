/*
 * Stores six strings about one publication: a newspaper's name and number, a notice number and
 * date, and a ЕФРСБ publication number and notice date.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Публикация
    {
        private string newspaperName;
        private string newspaperNumber;
        private string noticeNumber;
        private string noticeDate;
        private string efrsbPublicationNumber;
        private string efrsbNoticeDate;
        public string Название_газеты
        {
        get => newspaperName;
        set => newspaperName = value;
    }
        public string Номер_газеты
    {
        get => newspaperNumber;
        set => newspaperNumber = value;
    }
        public string Номер_объявления
    {
        get => noticeNumber;
        set => noticeNumber = value;
    }
        /// <summary>
        /// Both notice dates are strings stored unparsed. No format is checked, and no order is
        /// enforced between the newspaper date and the ЕФРСБ date.
        /// </summary>
        public string Дата_объявлениея
    {
        get => noticeDate;
        set => noticeDate = value;
    }
        public string Номер_публикации_ЕФРСБ
    {
        get => efrsbPublicationNumber;
        set => efrsbPublicationNumber = value;
    }
        public string Дата_объявления_ЕФРСБ
        {
        get => efrsbNoticeDate;
        set => efrsbNoticeDate = value;
    }
}
}
