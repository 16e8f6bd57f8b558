/*
 * Holds an array of Требование and a bool flag, both settable; the flag starts false.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПланРеструктуризации
    {
        /// <summary>
        /// The setter keeps the caller's array reference, so later changes to that array show
        /// through Список_требований.
        /// </summary>
        private Требование[] claims;
        private bool planApproved;
        public Требование[] Список_требований
        {
            get => claims;
            set => claims = value;
        }
        public bool План_утвержден
        {
            get => planApproved;
            set => planApproved = value;
        }
    }
}
