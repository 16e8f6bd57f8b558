/*
 * Groups a notification date with two arrays of Работник, one for working people and one for
 * dismissed people.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Работники
    {
        private string notificationDate;
        /// <summary>
        /// The two arrays are independent, so the same Работник reference can appear in both.
        /// Arrays cannot grow, so moving a person means assigning new arrays.
        /// </summary>
        private Работник[] working;
        private Работник[] dismissed;
        public string Дата_уведомления
        {
        get => notificationDate;
        set => notificationDate = value;
    }
        public Работник[] Работающие
    {
        get => working;
        set => working = value;
    }
        public Работник[] Уволенные
        {
        get => dismissed;
        set => dismissed = value;
    }
}
}
