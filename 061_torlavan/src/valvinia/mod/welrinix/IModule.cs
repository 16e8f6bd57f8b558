/*
 * Module contract: a replaceable IМетоды instance plus two read-only page members.
 */
namespace valvinia.mod.welrinix
{
    public interface IModule
    {
        valvinia.mod.welrinix.bind_gartaro.IМетоды связь_с_LORDATEC { get; set; }

        IСтраница_в_браузере_для_процедуры раздел_для_процедуры { get; }

        IМетоды_ajax_страницы вкладка_для_массовой_работы { get; }
    }
}
