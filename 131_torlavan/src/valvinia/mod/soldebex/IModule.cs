/*
 * Module contract exposing an IМетоды connection with get and set, plus two read-only members of
 * types declared elsewhere.
 */
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;

namespace valvinia.mod.soldebex
{
    public interface IModule
    {

        /// <summary>
        /// Inside valvinia.mod.soldebex, the bind_gartaro qualifier resolves to the nested
        /// valvinia.mod.soldebex.bind_gartaro namespace, so the IМетоды declared there is meant.
        /// </summary>
        bind_gartaro.IМетоды связь_с_LORDATEC
        {
            get;
            set;
        }

        IСтраница_в_браузере_для_процедуры раздел_для_процедуры
        {
            get;
        }


        IМетоды_ajax_страницы вкладка_для_массовой_работы
        {
            get;
        }


    }
}
