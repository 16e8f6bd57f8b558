/*
 * Editor session with a dirty flag, replaceable editor settings and record mapper, a read-only
 * layout catalog, and the wizard state from Selection. It also offers the parameterless commands
 * Cursor, EnableInput, Close and Reset.
 */
namespace App.Import2
{
    public interface IEditorSession
    {
        bool IsDirty();

        void IsDirty(bool value);

        IConfigurationSettings Editor();

        void Editor(IConfigurationSettings value);

        IRecordMapper Document();

        void Document(IRecordMapper value);

        global::App.Formats2.IRegistryCatalog Layout();

        void Cursor();

        void EnableInput();

        void Close();

        void Reset();

        global::App.Formats2.WizardForm.WizardState Selection();
    }
}
