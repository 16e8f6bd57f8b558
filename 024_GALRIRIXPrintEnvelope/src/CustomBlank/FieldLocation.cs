/*
 * Base for field specifications holding a normal and an extra TextLocation, both created empty in
 * the constructor so a new field starts with two empty locations.
 */
namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public abstract class FieldLocation: IFieldLocation
    {
        protected TextLocation _NormalLocation;
        protected TextLocation _ExtraLocation;

        public FieldLocation()
        {
            _NormalLocation = new TextLocation();
            _ExtraLocation = new TextLocation();
        }

        public ITextLocation NormalLocation
        {
            get { return _NormalLocation; }
            // Keeps the value only if it is a TextLocation; any other ITextLocation, or null,
            // leaves the field null.
            set { _NormalLocation = value as TextLocation; }
        }

        public ITextLocation ExtraLocation
        {
            get { return _ExtraLocation; }
            set { _ExtraLocation = value as TextLocation; }
        }

    }
}
