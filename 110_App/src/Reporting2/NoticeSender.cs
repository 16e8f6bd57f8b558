/*
 * Sends creditor notices and email letters through the inherited ordering call Заказать_отправку.
 * The AmaDbBinding it uses is built over the same IDocumentSource that supplies the contract
 * number and receives error reports. Both methods catch every exception, log it, and pass its
 * type, message and stack trace to the source.
 */
using valvinia.mod.rsem;
using App.Resources;
using Efrsb.Messages;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.MassReport.CreditorSent;
using System;

namespace Reporting2
{
    public class NoticeSender : Module
    {
        private readonly IDocumentSource source;

        public NoticeSender(IDocumentSource source) : base(string.Empty, new AmaDbBinding(source))
        {
            this.source = source;
        }

        /// <summary>
        /// Returns the order's message when the order is rejected, and null both on success and
        /// after a caught exception, so null alone does not tell the caller the notice was sent.
        /// </summary>
        public string SendCreditorSent(CreditorSentModel model)
        {
            try
            {
                На_отправку task = CreditorLetterMapper.ToCreditorSendTask(model, source?.ReadDescription());
                На_заказ order = Заказать_отправку(task);
                if (!order.ok)
                {
                    return order.message;
                }
            }
            catch (Exception ex)
            {
                _log.Error(StringTable.CGg(), ex);
                source?.A(ex.GetType().ToString(), ex.Message, ex.StackTrace);
            }
            return null;
        }

        /// <summary>
        /// On success this returns id_Email_Message and reports true to onResult. On rejection it
        /// logs recipient, message, contract, sender and manager INN and reports false; on an
        /// exception it reports false with a fixed text. Only the success path returns non-null.
        /// </summary>
        public string SendEmailLetter(EmailLetterModel letter, Action<bool, string> onResult = null)
        {
            try
            {
                // Fills a missing contract number on the passed-in letter itself, so the caller's
                // object keeps the value afterwards.
                if (string.IsNullOrEmpty(letter.ContractNumber))
                {
                    letter.ContractNumber = source?.ReadDescription();
                }
                На_отправку task = EmailLetterMapper.ToSendTask(letter);
                На_заказ order = Заказать_отправку(task);
                if (order.ok)
                {
                    onResult?.Invoke(true, StringTable.CGH() + letter.To?.Email + StringTable.CGh());
                    return order.id_Email_Message;
                }
                _log.Error(StringTable.CGH() + letter.To?.Email + StringTable.CGI() + Environment.NewLine
                    + StringTable.CGi() + order.message + StringTable.nz() + Environment.NewLine
                    + StringTable.CGJ() + letter.ContractNumber + StringTable.aeE() + Environment.NewLine
                    + StringTable.CGj() + letter.From?.Name + StringTable.aeE() + Environment.NewLine
                    + StringTable.CGK() + letter.Manager?.INN + StringTable.BJ());
                onResult?.Invoke(false, StringTable.CGH() + letter.To?.Email + StringTable.CGI() + Environment.NewLine
                    + Environment.NewLine + StringTable.CGi() + order.message + StringTable.nz());
            }
            catch (Exception ex)
            {
                _log.Error(StringTable.CGg(), ex);
                source?.A(ex.GetType().ToString(), ex.Message, ex.StackTrace);
                onResult?.Invoke(false, StringTable.CGk() + Environment.NewLine + Environment.NewLine
                    + StringTable.CGL() + Environment.NewLine + StringTable.CGl() + Environment.NewLine
                    + StringTable.CGM() + Environment.NewLine + StringTable.CGm());
            }
            return null;
        }
    }
}
