/*
 * Interface for objects that can apply their current values and save them.
 */
namespace GALRIRIX.Economic.Import.CsvUserControl
{
    public interface IApply
    {
        void Apply();
        void Save();
    }
}
