/*
 * Pairs a value with its wrap mode and stretch flag for Manager.Draw, and supplies the destination
 * street field's default specification and name.
 */
using System.Drawing;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    /// <summary>
    /// Its three values are fixed by the constructor, since every setter is private.
    /// </summary>
    public class InfoField
    {
        public string Value { get; private set; }
        public WrapType WrapType { get; private set; }
        public bool Stretch { get; private set; }
        public InfoField(string value, WrapType wtype,bool stretch)
        {
            this.Value = value;
            this.WrapType = wtype;
            this.Stretch = stretch;
        } 
    }

    public static class ToStreetLink
    {
        /// <summary>
        /// Manager.Draw uses this as a dictionary key and as an upper-cased prefix matched against
        /// XML field names.
        /// </summary>
        public const string Name = "Улица места назначения";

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
        /// Street values are drawn without stretching.
        /// </summary>
        public static InfoField CreateInfoField(string value, WrapType wrap)
        {   
            return new InfoField(value,wrap,false);            
        }
    }
}
