/*
 * Supplies a display color for each part of a FieldValues row: name, old, new, merged and pointer.
 */
namespace GALRIRIX.Merger
{
    public interface IFieldsColorer
    {
        System.Drawing.Color NameColor(FieldValues row);
        System.Drawing.Color OldColor(FieldValues row);
        System.Drawing.Color NewColor(FieldValues row);
        System.Drawing.Color MergedColor(FieldValues row);
        System.Drawing.Color PointerColor(FieldValues row);
    }
}
