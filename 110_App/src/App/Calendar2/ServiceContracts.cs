/*
 * Declares service contracts that retrieve messages, procedures and managers as interop types,
 * notify a debtor with six strings, and send a document, plus a callback that reports a single
 * bool.
 */
using System.Collections.Generic;
using System.Data;
using Interop.Mimelio.efrsb;

namespace App.Calendar2
{
    public interface IProcedureService
    {
        /// <summary>
        /// offset and limit default to 0. Default values are compiled into each call site, so
        /// changing them requires rebuilding the callers.
        /// </summary>
        List<PlainMessage> GetMessages(string first, string second, string third, int offset = 0, int limit = 0);
        Dictionary<string, List<ProcedurePlainMessage>> GetProcedureMessages(List<Запрос_сообщений_по_должнику> requests, int offset = 0);
        List<Процедура> FindProcedures(string first, string second, string third = null);
        List<СРО> GetProcedures();
        List<АУ> GetManagers(string filter = null);
    }

    public interface IDebtorNotifier
    {
        void NotifyDebtor(string first, string second, string third, string fourth, string fifth, string sixth);
    }

    public interface IMessageSender
    {
        void SendMessage(DocumentCode code, IDbTransaction transaction = null);
    }

    public delegate void StatusCallback(bool value);
}
