/*
 * Editor settings exposed as overloaded method pairs: the parameterless form reads a value and the
 * one-argument form writes it. Besides flags and text such as title, caption and tooltip, it holds
 * an owner catalog, a selection handler and a component lookup. IEditorSession reads and replaces
 * an instance through Editor.
 */
namespace App.Import2
{
    public interface IConfigurationSettings
    {
        bool IsEnabled();

        void IsEnabled(bool value);

        bool IsHidden();

        void IsHidden(bool value);

        global::App.Formats2.IRegistryCatalog Owner();

        void Owner(global::App.Formats2.IRegistryCatalog value);

        ISelectionHandler Handler();

        void Handler(ISelectionHandler value);

        IComponentLookup Mode();

        void Mode(IComponentLookup value);

        string Title();

        void Title(string value);

        string Caption();

        void Caption(string value);

        string Tooltip();

        void Tooltip(string value);

        bool IsLocked();

        void IsLocked(bool value);

        string Category();

        void Category(string value);

        string Label();

        void Label(string value);

        string Description();

        void Description(string value);
    }
}
