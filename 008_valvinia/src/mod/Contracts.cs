using System;
using System.Collections.Generic;

// Contract between the host program and its modules (each module runs in its own AppDomain, so the
// data classes are serializable).
namespace valvinia.mod
{
    public interface IModule
    {
        void use_db(string connection_string);
        void on_Процедура(Корневое_событие произошло, IПроцедура с_процедурой);
        void on_АУ(Корневое_событие произошло, IАУ с_АУ);
        void актуализировать_процедуры(IEnumerable<IПроцедура> активные_процедуры);
        void актуализировать_схему_данных(string версия);
        void выполнить_еженочные_действия();
    }

    /// <summary>
    /// The host notifiers name these events in two ways; both names stand for one value.
    /// </summary>
    public enum Корневое_событие
    {
        Добавление,
        Изменение,
        Удаление,
        ПроцедураЗарегистрирована = Добавление,
        ПроцедураИзменена = Изменение,
        ПроцедураУдалена = Удаление
    }

    public enum Тип_лица
    {
        Физ_Лицо,
        Юр_Лицо,
        Физ = Физ_Лицо,
        физическое = Физ_Лицо,
        ФЛ = Физ_Лицо,
        Юр = Юр_Лицо
    }

    public enum Тип_процедуры
    {
        Наблюдение,
        Финансовое_оздоровление,
        Внешнее_управление,
        Конкурсное_производство,
        Процедура_Реструтуризации_ипотечного_покрытия,
        Внесудебное_банкротство_физлиц,
        Досудебная_санация,
        Ликвидируемый,
        СудП,
        ВнешнееУправления = Внешнее_управление,
        Реализация = Конкурсное_производство,
        // The values ElectrSKController returns
        АУ = СудП + 1,
        НРИ,
        Реструктуризация
    }

    public interface IАУ
    {
        string ama_id { get; }
        string ИНН { get; }
        string фамилия { get; }
        string имя { get; }
        string отчество { get; }
    }

    public interface IДолжник
    {
        string ama_id { get; }
        string ИНН { get; }
        string ОГРН { get; }
        Тип_лица тип_лица { get; }
        string фамилия { get; }
        string имя { get; }
        string отчество { get; }
        string СНИЛС { get; }
        string полное_наименование { get; }
        string наименование { get; }
    }

    public interface IПроцедура
    {
        string ama_id { get; }
        Тип_процедуры тип_процедуры { get; }
        IАУ АУ { get; }
        IДолжник должник { get; }
    }

    [Serializable]
    public class АУ : IАУ
    {
        public string ama_id { get; set; }
        public string ИНН { get; set; }
        public string фамилия { get; set; }
        public string имя { get; set; }
        public string отчество { get; set; }
    }

    [Serializable]
    public class Должник : IДолжник
    {
        public string ama_id { get; set; }
        public string ИНН { get; set; }
        public string ОГРН { get; set; }
        public Тип_лица тип_лица { get; set; }
        public string фамилия { get; set; }
        public string имя { get; set; }
        public string отчество { get; set; }
        public string СНИЛС { get; set; }
        public string полное_наименование { get; set; }
        public string наименование { get; set; }
    }

    [Serializable]
    public class Процедура : IПроцедура
    {
        public string ama_id { get; set; }
        public Тип_процедуры тип_процедуры { get; set; }
        public АУ АУ { get; set; }
        public Должник должник { get; set; }
        IАУ IПроцедура.АУ => АУ;
        IДолжник IПроцедура.должник => должник;
    }

    /// <summary>The procedure as a page sends it back in JSON.</summary>
    [Serializable]
    public class Deserializable_Процедура : Процедура
    {
    }
}

namespace valvinia.mod.bind_gartaro
{
    /// <summary>Host side: stores a document a module generated into the procedure's file store.</summary>
    public interface IГенератор_документов
    {
        void учесть_сгенерированный_документ(IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false);
    }

    /// <summary>Host methods every module may call (settings, error log, proxy, licence data).</summary>
    public interface IМетоды : IDisposable
    {
        Dictionary<string, string> AppSettings { get; }
        void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace);
        bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password);
        string номер_договора_на_LORDATEC();
        string токен_короткоживущей_лицензии_на_LORDATEC();
    }
}
