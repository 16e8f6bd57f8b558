/*
 * Has the same int-and-string shape as ПризнакиПред but is a separate type, so the two cannot be
 * assigned to each other. key defaults to 0.
 */
namespace OBVEVO.Domain.Deals
{
    public class ПризнакиФикт
    {
        private int ID_признака;
        private string Значение_признака;

        public int key
        {
            get { return this.ID_признака; }
            set { this.ID_признака = value; }
        }

        public string val
        {
            get { return this.Значение_признака; }
            set { this.Значение_признака = value; }
        }
    }
}
