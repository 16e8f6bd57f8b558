using System;
using System.Collections.Generic;
using valvinia.mod;
using valvinia.mod.rmyf;
using valvinia.mod.rmyf.select2;

namespace valvinia.Tests
{
    /// <summary>
    /// What the host hands a module as связь_с_LORDATEC, as far as the tested actions reach it:
    /// settings, the error log, the accounts to order, and what processing and document calls received;
    /// other host calls are not part of these tests.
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
        public List<Параметры_выписки> Statements;
        public valvinia.mod.rmyf.select2.baccount.Item ProcessedAccount;
        public IПроцедура DocumentProcedure;
        public void учесть_сгенерированный_документ(IПроцедура процедура, string путь, string file_body_html, bool открыть_UI = false) => DocumentProcedure = процедура;
        public void зарегистрировать(Событие_для_статистического_учёта событие) { }
        public Response выбрать_должников_по_строке_запроса_select2(string q) => throw new NotSupportedException();
        public Item получить_должника_в_текущей_процедуре_для_select2() => throw new NotSupportedException();
        public valvinia.mod.rmyf.select2.baccount.Response выбрать_банковские_счета_по_строке_запроса_select2(string q, string id_должника) => throw new NotSupportedException();
        public List<Параметры_выписки> подготовить_параметры_выписок(Заказ_выписок заказ) => Statements;
        public Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(valvinia.mod.rmyf.select2.baccount.Item счёт, string с_даты, string по_дату, string текст)
        {
            ProcessedAccount = счёт;
            return new Результат_учёта_банковской_выписки { ok = true, Отметить_как_учтённую = true };
        }
        public void Dispose() { }
    }
}
