/*
 * A key/value pair of an int id and a string. A serializer that uses property names emits the
 * lowercase key and val as written.
 */
namespace OBVEVO.Domain.Deals
{
    public class ПризнакиПред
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
