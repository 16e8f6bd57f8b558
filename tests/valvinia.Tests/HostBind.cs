using System;
using System.Collections.Generic;
using valvinia.mod;
using valvinia.mod.rmyf;
using valvinia.mod.rmyf.select2;

namespace valvinia.Tests
{
    /// <summary>
    /// What the host hands a module as связь_с_LORDATEC, as far as the tested actions reach it:
    /// settings and the error log; other host calls are not part of these tests.
    /// </summary>
    public class HostBind : MarshalByRefObject, valvinia.mod.rmyf.bind_gartaro.IМетоды
    {
        public readonly List<string> Errors = new List<string>();
        public Dictionary<string, string> AppSettings { get; } = new Dictionary<string, string>();
        public void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace) => Errors.Add(ClassName + ": " + Message);
        public string userDataFolder_для_WebView2() => null;
        public bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password) => false;
        public string номер_договора_на_LORDATEC() => null;
        public string токен_короткоживущей_лицензии_на_LORDATEC() => null;
        public void учесть_сгенерированный_документ(IПроцедура процедура, string путь, string file_body_html, bool открыть_UI = false) => throw new NotSupportedException();
        public void зарегистрировать(Событие_для_статистического_учёта событие) { }
        public Response выбрать_должников_по_строке_запроса_select2(string q) => throw new NotSupportedException();
        public Item получить_должника_в_текущей_процедуре_для_select2() => throw new NotSupportedException();
        public valvinia.mod.rmyf.select2.baccount.Response выбрать_банковские_счета_по_строке_запроса_select2(string q, string id_должника) => throw new NotSupportedException();
        public List<Параметры_выписки> подготовить_параметры_выписок(Заказ_выписок заказ) => throw new NotSupportedException();
        public Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(valvinia.mod.rmyf.select2.baccount.Item счёт, string с_даты, string по_дату, string текст) => throw new NotSupportedException();
        public void Dispose() { }
    }
}
