/*
 * Links incoming letters to the outgoing letters they answer, one manager procedure at a time.
 * Update loads every procedure and hands each id to UpdateForManagerProcedure. That method loads
 * the procedure's outgoing and incoming rows and builds a match text for each outgoing row. It
 * compares each incoming row's number_reply with those texts and, on a match, writes the ids both
 * ways. Both datasets are then saved through the business objects.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using log4net;

namespace OBVEVO.DBUpdate.MailUpdate
{
    public class MailReplyUpdate
    {
        private readonly ILog log = LogManager.GetLogger(typeof(MailReplyUpdate));

        public void Update(IDbConnection connection)
        {
            log.InfoFormat("Обновляем связь 'Входящие - Исходящие': {0} -- {1}", "3.95.1", "3.96");

            var mpDS = ManagerProcedureBO.GetAll(false);
            foreach (var mp in mpDS.ManagerProcedure)
            {
                log.DebugFormat("Обновление для процедуры ID: {0}", mp.manproc_id);
                UpdateForManagerProcedure(mp.manproc_id);
                log.DebugFormat("Обновление для процедуры ID: {0} выполнено", mp.manproc_id);
            }

            log.Info("Связь 'Входящие - Исходящие' обновлена");
        }

        /// <summary>
        /// Обновление для процедуры
        /// </summary>
        /// <param name="manProcId"></param>
        private void UpdateForManagerProcedure(Guid manProcId)
        {
            // Both early returns skip the matching loop when either side is empty, so nothing is
            // saved for such a procedure.
            var mailOutDS = MailOutBO.GetByManProcId(manProcId);
            if (mailOutDS.MailOut.Count == 0)
            {
                log.DebugFormat("Нет исходящих для процедуры ID: {0}, нечего обновлять", manProcId);
                return;
            }

            var mailInDS = MailInBO.GetByManProcId(manProcId);
            if (mailInDS.MailIn.Count == 0)
            {
                log.DebugFormat("Нет входящих для процедуры ID: {0}, нечего обновлять", manProcId);
                return;
            }

            //словарь, пары "guid исходящего"-"строка из полей 
            //полей для сопоставления входящим" исходящих
            Dictionary<Guid, string> dict = new Dictionary<Guid, string>();
            // The match text must equal number_reply exactly, case included. Example: number 15,
            // document name "Запрос" and no send date give "№ 15. Запрос _", with a space before
            // the underscore. With a send date the tail is "от " plus the date in the current
            // culture's short format.
            foreach (var mailOut in mailOutDS.MailOut)
            {
                string value = string.Format("№ {0}. {1} ", mailOut.mail_number, mailOut.document_name);
                if (mailOut.Issend_dateNull())
                    value += "_";
                else
                    value += string.Format("от {0}", mailOut.send_date.ToShortDateString());
                // Dictionary.Add throws if two outgoing rows share a mail_id.
                dict.Add(mailOut.mail_id, value);
            }

            foreach (var mailIn in mailInDS.MailIn)
            {
                foreach (var dictRow in dict)
                {
                    //у входящего № письма исходящего не заполнен - пропускаем
                    if (mailIn.Isnumber_replyNull())
                    {
                        // A null number_reply is replaced with an empty string, which also marks
                        // the row as modified. The inner loop then stops, because nothing can
                        // match.
                        mailIn.number_reply = "";
                        break;
                    }

                    //искомый исходящий
                    if (mailIn.number_reply.Equals(dictRow.Value))
                    {
                        //записываем Guid исходящего
                        mailIn.reply_id = dictRow.Key;

                        //у исходящего записываем reply_id = input_id
                        mailOutDS.MailOut.First(x => x.mail_id == dictRow.Key).reply_id = mailIn.mail_id;

                        // If several incoming rows carry the same text, each gets this outgoing
                        // id, while the outgoing row keeps the id of the last incoming row
                        // processed.
                        log.DebugFormat("Задаем связь 'вх/исх' in: {0}, out: {1}", mailIn.mail_id, dictRow.Key);

                        //обнуляем number_reply - теперь оно не нужно
                        mailIn.number_reply = "";

                        // Only the first outgoing row whose text matches is used; later rows with
                        // the same text are not checked.
                        break;
                    }//иначе переходим к следующей записи
                }
            }

            // GetChanges returns null when no row is Modified. Saving needs at least one modified
            // outgoing row, so a run that only blanked null number_reply values writes nothing.
            // The save calls receive the full datasets, not the change sets.
            var mailOutChanges = (MailOutDS)mailOutDS.GetChanges(DataRowState.Modified);
            var mailInChanges = (MailDS)mailInDS.GetChanges(DataRowState.Modified);

            //если ни одного изменения, нечего обновлять
            if (mailOutChanges == null || mailInChanges == null || mailOutChanges.Tables[0].Rows.Count == 0)
            {
                log.InfoFormat("Для текущей процедуры не удалось задать хотя бы одну связь... ");
                return;
            }

            MailOutBO.Update396_3991(mailOutDS);
            MailInBO.Update396(mailInDS);
        }
    }
}
