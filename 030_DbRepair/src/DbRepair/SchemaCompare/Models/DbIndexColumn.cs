/*
 * One index column, with its sort direction.
 */
namespace DbRepair.SchemaCompare.Models
{
    public class DbIndexColumn
    {
        public string Name { get; set; }

        public bool IsAscendingSorting { get; set; }
    }
}
