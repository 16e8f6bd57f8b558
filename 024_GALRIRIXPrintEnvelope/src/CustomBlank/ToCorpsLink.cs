/*
 * Supplies the default field specification and the value wrapper for the destination
 * building-section field, under the Name that Manager.Draw also uses as a key.
 */
using System.Drawing;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class ToCorpsLink
    {
        /// <summary>
        /// Must match the start of the XML field name once both are upper-cased, or the value is
        /// not drawn.
        /// </summary>
        public const string Name = "Корпус места назначения";

        public static IFieldSpecification CreateSpecification()
        {
            FieldSpecification specification = new FieldSpecification();
            specification.Enabled = false;
            specification.FontName = "Verdana";
            specification.MaxFontHeight = 5;
            specification.MinFontHeight = 3;
            specification.Color = Color.FromArgb(0, 100, 255);
            specification.Name = Name;
            TextLineLocation location = new TextLineLocation();
            location.Enabled = true;
            location.Length = 64.5f;
            location.X = 85;
            location.Y = 63.5f;
            specification.NormalLocation.Add(location);
            return specification;
        }
        /// <summary>
        /// No stretching is applied to this value.
        /// </summary>
        public static InfoField CreateInfoField(string value, WrapType wrap)
        {
            return new InfoField(value, wrap, false);
        }
    }
}
