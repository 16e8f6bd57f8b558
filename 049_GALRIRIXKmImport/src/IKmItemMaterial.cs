/*
 * Material item adding the full unit name, implemented by KmItemMaterial.
 */
namespace GALRIRIX.KmImport
{
    public interface IKmItemMaterial:IKmItem 
    {
        string FullUnitName { get; }
    } //interface IKmItemMaterial

}
