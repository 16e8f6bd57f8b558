using System;
using System.Collections.Generic;

namespace valvinia.mod.rmyf
{
    /// <summary>
    /// Открытый интерфейс модуля
    /// </summary>
    public interface IModule
    {
        /// <summary>
        /// The property is settable so the host can supply its callbacks to the module.
        /// </summary>
        bind_gartaro.IМетоды связь_с_LORDATEC { get; set; }

        /// <summary>
        /// This method takes no arguments, so every lookup and every record it needs must go
        /// through связь_с_LORDATEC.
        /// </summary>
        void работать_модально_с_банковскими_выписками_через_сервис();
    }

    [Serializable]
    public class Заказ_выписок
    { 
        /// <summary>
        /// A freshly created order leaves the enum fields at zero, so it defaults to текущей,
        /// всем_основным and с_даты_последней_выписки_по_настоящее_время.
        /// </summary>
        public В_процедуре В_процедуре ;
        /// <summary>
        /// The chosen procedure is stored separately from В_процедуре. Nothing in this type ties
        /// one to the other.
        /// </summary>
        public select2.Item выбранная_процедура ;
        public По_счетам По_счетам ;
        public select2.Item выбранный_счёт ;
        public За_период За_период ;
        /// <summary>
        /// Dates are kept as strings and are not parsed here. The callback documentation expects
        /// the yyyy-MM-dd format.
        /// </summary>
        public string с_даты ;
        public string по_дату;
    }//Заказ_выписок

    [Serializable]
    public class Параметры_выписки
    { 
        public string Номер_расчётного_счёта;
		public Должник Должник ;
		public АУ АУ ;
    }//Параметры_выписки

    [Serializable]
    public class Результат_учёта_банковской_выписки
    { 
        /// <summary>
        /// ok and message report whether the recording succeeded. The two flags below tell the
        /// caller what to do with the statement next.
        /// </summary>
        public bool ok ;
        public string message ;
        public bool Отметить_как_учтённую ;
        public bool Перейти_к_следующей_выписке ;
    }//Результат_учёта_банковской_выписки

    /// <summary>Тип ответа от select2 </summary>
    namespace select2 
    {
        /// <summary>
        /// строка, выводимая в списке выбора + id строки
        /// </summary>
        [Serializable]
        public class Item
        {
            public string id;
            public string text;
        }

        [Serializable]
        public class GenericResponse< TItem > where TItem : Item, new ()
        {
            public List< TItem > results;
        }//GenericResponse

        [Serializable]
        public class Response : GenericResponse< Item > { }

    }//select2


    /// <summary>Тип ответа от select2 для банковских счетов </summary>
    namespace select2.baccount  
    {
        /// <summary>
        /// The account entry derives from select2.Item, so it meets the GenericResponse constraint.
        /// It also carries its debtor, so a chosen account always knows its owner.
        /// </summary>
        [Serializable]
        public class Item : select2.Item { public select2.Item должник; }

        [Serializable]
        public class Response : GenericResponse< Item > { }

    }//select2

    /// <summary>
    /// The first member has the value zero and is the default for unset fields, so reordering these
    /// members changes what an empty order means.
    /// </summary>
    public enum В_процедуре
    {
        текущей,
        всех_активных,
        выбранной
    }

    public enum По_счетам
    {
        всем_основным,
        выбранному
    }

    public enum За_период
    {
        с_даты_последней_выписки_по_настоящее_время,
        выбранный
    }

    public enum Событие_для_статистического_учёта
    {
        /// <summary>вызов_модуля</summary>
        вызов_модуля ,
        /// <summary>заказ_выписок</summary>
        заказ_выписок ,
        /// <summary>запрос_готовой_выписки</summary>
        запрос_готовой_выписки ,
        /// <summary>уведомление_о_получении_выписки</summary>
        уведомление_о_получении_выписки ,
        /// <summary>ошибка_при_попытке_вызвать_метод_скб</summary>
        ошибка_при_попытке_вызвать_метод_скб ,
        /// <summary>скб_вернул_ошибку</summary>
        скб_вернул_ошибку ,
        /// <summary>безнадёжный_запрос</summary>
        безнадёжный_запрос,
        error,
        Модальная_картотека_Банковская_выписка,
        Получить_выписку_первый_запрос,
        Получить_выписку_запрос_далее,
        Получить_выписку_запрос_сообщить_об_успешном_получении,
        выписка_ошибка,
        выписка_долго,
        // The lot events bind_ama maps to statistic sections
        Подготовка_торгов,
        Одобрить_заявку_даже_при_нулевом_обеспечении,
        Переторгнуть_проигравших_по_цене_ниже_минимальной,
        Переторгнуть_проигравших_по_цене_ниже_минимальной_на_ОТП,
        Скопировать_лот_по_номинальной_цене,
        Скопировать_лот_по_начальной_цене,
        Принять_заявку_с_обеспечением_ниже_минимального
    }

    namespace bind_gartaro
    {
        /// <summary>
        /// Открытый интерфейс с функциями обратного вызова.
        /// </summary>
        public interface IМетоды : valvinia.mod.bind_gartaro.IГенератор_документов, IDisposable
        { 
            string userDataFolder_для_WebView2();
            /// <summary>
            /// The proxy values are passed by ref, so the host may overwrite what the caller passes
            /// in. The bool result reports whether a proxy should be used.
            /// </summary>
            bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password);
            void зарегистрировать(Событие_для_статистического_учёта событие) ;

            Dictionary<string, string> AppSettings { get; }
            void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace);
            /// <summary>
            /// Поиск должника по строке ввода Select2
            /// </summary>
            /// <param name="q">сроковый запрос</param>
            /// <returns>Экземпляр Response</returns>
            select2.Response выбрать_должников_по_строке_запроса_select2( string q ) ;

            /// <summary>
            ///     По текущей процедуре должника
            /// </summary>
            /// <returns>Экземпляр select2.Item</returns>
            select2.Item получить_должника_в_текущей_процедуре_для_select2();

            /// <summary>
            /// Поиск банковских счетов по строке ввода Select2
            /// </summary>
            /// <param name="q">строковый запрос</param>
            /// <param name="id_должника">id должника из select2.Item</param>
            /// <returns>Экземпляр select2.baccount.Response</returns>
            select2.baccount.Response выбрать_банковские_счета_по_строке_запроса_select2(
            string q,
            string id_должника ) ;


            /// <summary>
            /// Подготавливает для каждого счёта таблицу с учётом последнего
            /// выполнения заказа выписок
            /// </summary>
            /// <param name="заказ">входящий заказ</param>
            /// <returns> Список параметров выписок </returns>
            List< Параметры_выписки > подготовить_параметры_выписок(
            valvinia.mod.rmyf.Заказ_выписок заказ);

            /// <summary>
            /// Обмен данными с LORDATEC по поводу банковской выписки модальным
            /// образов, через запуск формы WindowsForms с использованием
            /// встроенного веб-браузера (Edge/ActiveX)
            /// </summary>
            /// <param name="счёт">Member по банковскому счёту </param>
            /// <param name="с_даты">Дата начала периода сверки в формате yyyy-MM-dd</param>
            /// <param name="по_дату">Дата конца периода сверки в формате yyyy-MM-dd</param>
            /// <param name="текст_банковской_выписки">Текст банковской выписки</param>
            /// <returns>Результат выполнения</returns>
            Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(
            select2.baccount.Item счёт,
            string с_даты,
            string по_дату,
            string текст_банковской_выписки ) ;

        }// интерфейс bind_gartaro.IМетоды

    }//namespace valvinia.mod.rmyf.bind_gartaro

}
