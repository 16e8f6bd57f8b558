/*
 * Describes one person by full name, position and dismissal order date, all stored as strings.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Работник
    {
        private string fullName;
        private string position;
        /// <summary>
        /// The dismissal date is unchecked text. Nothing here ties it to whether the record sits in
        /// Работающие or in Уволенные of Работники.
        /// </summary>
        private string dismissalOrderDate;
        public string ФИО
        {
        get => fullName;
        set => fullName = value;
    }
        public string Должность
    {
        get => position;
        set => position = value;
    }
        public string Дата_приказа_об_увольнении
        {
        get => dismissalOrderDate;
        set => dismissalOrderDate = value;
    }
}
}
