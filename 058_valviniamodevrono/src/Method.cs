/*
 * Supplies a base IMethod whose members do nothing and return fixed results: null, Guid.Empty,
 * false, true for the outgoing-mail check, or new empty collections. A derived class can override
 * only the members it needs. It derives from MarshalByRefObject and returns null from
 * InitializeLifetimeService, so an instance passed across application domains is reached by
 * reference and its remoting lease never expires.
 */
using System;
using System.Collections.Generic;
using valvinia.mod.evrono;
namespace valvinia.mod.evrono
{
    public class Method : MarshalByRefObject, IMethod
    {
        public virtual void Сохранение_полученых_данных(String data) { }

        public virtual void ДобавитьИсходящуюПочту(string guid, string name) { }

        public virtual void ОбновитьИсходящуюПочту(string guid, string error) { }

        public virtual void ОтметитьУведомление(string guid, string text, int responseWaitingDays) { }

        public virtual EVRONOManager Управляющий()
        {
            return null;
        }

        public virtual EVRONODebtor Должник()
        {
            return null;
        }

        public virtual String GetFileStorage()
        {
            return null;
        }

        public virtual List<EVRONOManagerProcedure> ПоискПроцедуры(string ManagerINN, string DebtorINN, string Procedure)
        {
            return null;
        }

        public virtual Guid ДобавитьВходящуюПочту(Guid mailId, Guid manproc_id, string Sender, string SenderDate, string Notes, string ReplyId)
        {
            return Guid.Empty;
        }

        public virtual bool ЕстьВходящаяПочта(Guid mailId)
        {
            return false;
        }

        /// <summary>
        /// Unlike the incoming-mail check, this returns true, so by default every guid is reported
        /// as already present.
        /// </summary>
        public virtual bool ЕстьИсходящаяПочта(string guid)
        {
            return true;
        }

        public virtual string ИсходящаяПочтаКаталог()
        {
            return null;
        }

        public virtual String ПолучитьАдресДляКорреспонденции()
        {
            return null;
        }

        public virtual String ПолучитьТипПроцедуры()
        {
            return null;
        }

        /// <summary>
        /// Returns a new empty list rather than null, so a caller can enumerate the result without
        /// a null check.
        /// </summary>
        public virtual List<EVRONOBank> ПолучитьБанки()
        {
            return new List<EVRONOBank>();
        }

        /// <summary>
        /// Each read builds a new empty dictionary, so nothing added to it is kept for the next
        /// read.
        /// </summary>
        public virtual Dictionary<string, string> AppSettings => new Dictionary<string, string>();

        public virtual void Dispose() { }

        public virtual void ОтправитьСтатистику(String debtorInn, String debtorOgrn, String debtorSnils, String markName) { }

        public override Object InitializeLifetimeService()
        {
            return null;
        }
    }
}
