using System;
using System.Collections.Generic;

namespace valvinia.mod.evrono
{
    /// <summary>
    /// What the host hands the evrono module (Связь_с_LORDATEC): procedure, practitioner and debtor
    /// data, the mail registers and the file store.
    /// </summary>
    public interface IMethod : IDisposable
    {
        Dictionary<string, string> AppSettings { get; }
        void Сохранение_полученых_данных(string data);
        void ДобавитьИсходящуюПочту(string guid, string name);
        void ОбновитьИсходящуюПочту(string guid, string error);
        void ОтметитьУведомление(string guid, string text, int responseWaitingDays);
        EVRONOManager Управляющий();
        EVRONODebtor Должник();
        string GetFileStorage();
        List<EVRONOManagerProcedure> ПоискПроцедуры(string ManagerINN, string DebtorINN, string Procedure);
        Guid ДобавитьВходящуюПочту(Guid mailId, Guid manproc_id, string Sender, string SenderDate, string Notes, string ReplyId);
        bool ЕстьВходящаяПочта(Guid mailId);
        bool ЕстьИсходящаяПочта(string guid);
        string ИсходящаяПочтаКаталог();
        string ПолучитьАдресДляКорреспонденции();
        string ПолучитьТипПроцедуры();
        List<EVRONOBank> ПолучитьБанки();
        void ОтправитьСтатистику(string debtorInn, string debtorOgrn, string debtorSnils, string markName);
    }
}
