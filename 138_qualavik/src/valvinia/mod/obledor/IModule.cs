/*
 * Module contract that holds a settable host binding, builds an application and sends an archive
 * from a path.
 */
using qualavik.obledor.seed;

namespace valvinia.mod.obledor
{
    public interface IModule
    {
        bind_gartaro.IМетоды связь_с_LORDATEC { get; set; }

        string Сформировать_заявку_на_открытие_спецсчетов();

        void Прочитать_архив_и_отправить(string path); 
    }

}
