/*
 * A FieldSpecification subtype with no members of its own: it is saved under its own element name
 * and drawn without resize handles.
 */
namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class PostIndexSpecification : FieldSpecification
    {
        public PostIndexSpecification()
        {

        }
    }
}
