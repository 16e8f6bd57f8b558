/*
 * A view's name and its defining command text.
 */
namespace DbRepair.SchemaCompare.Models
{
	public class DbView
    {
        public string Name { get; set; }

        public string Command { get; set; }
    }
}
