/*
 * Saves one document for an IПроцедура, given a filename plus an HTML body and a second body.
 */
namespace valvinia.mod.soldebex.bind_gartaro
{
    public interface IDocumentGenerator
    {
        void сохранение_документа_в_фх(IПроцедура процедура,string filename, string file_body_html, string file_body);
    }
}
