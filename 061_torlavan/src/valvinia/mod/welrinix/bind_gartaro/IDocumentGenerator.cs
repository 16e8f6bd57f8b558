/*
 * Contract that takes a procedure, a file name, and HTML and plain file bodies.
 */
namespace valvinia.mod.welrinix.bind_gartaro
{
    public interface IDocumentGenerator
    {
        void на_генерацию_документа(
            IПроцедура процедура,
            string filename,
            string file_body_html,
            string file_body);
    }
}
