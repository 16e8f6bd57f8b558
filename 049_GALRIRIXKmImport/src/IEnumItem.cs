/*
 * Read-only view of one enumeration value, implemented by EnumItem.
 */
namespace GALRIRIX.KmImport
{
    public interface IEnumItem
    {
        string Identifier { get;}
        string Present { get;}
        string Description { get;}
    }
}
