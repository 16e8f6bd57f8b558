/*
 * Queues letter-sending jobs and runs them in parallel, reporting progress as timestamped Russian
 * log lines through a caller-supplied callback. Callers add jobs with AppendSendingTask and then
 * call StartSending, which starts every job and blocks until each job's result has been logged,
 * then logs a sent/not-sent tally. Auth data is built from the first manager appended and shared
 * by every job. Each job is a SendingTask that maps the mail record and calls the injected send
 * function.
 */
using OBVEVO.Common;
using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;


namespace GARTARO.Data.CS.RPSS
{
    using Auth = GARTARO.Data.CS.Managers.RPAuthData.RPAuthDataController;
    public class AsyncSendingDispatcher
    {
        private readonly Action<string> displayLog;
        private readonly Func<SendLetterRequest, ApiAuthData, SendLetterResponse> send;

        private readonly List<SendingTask> tasks = new List<SendingTask>();
        /// <summary>
        /// Built lazily from the first manager passed to AppendSendingTask, with its token
        /// decrypted, and reused for every later task, even one appended with a different manager.
        /// </summary>
        private ApiAuthData authData;



        public AsyncSendingDispatcher(Action<string> diplayLog, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> send)
        {
            displayLog = diplayLog;
            this.send = send;
        }

        public void AppendSendingTask(MailOutInfo mailOut, ManagerInfo manager)
        {
            if (authData == null)
            {
                authData = new ApiAuthData
                {
                    ID = manager.RpssApiId,
                    Token = Auth.Decrypt(manager.RpssApiToken)
                };
            }

            // Numbers are 1-based in append order (the third task appended gets 3). They serve
            // only to identify letters in the log lines.
            var task = new SendingTask(mailOut, manager, authData, send, tasks.Count + 1);
            tasks.Add(task);
        }

        public void StartSending()
        {
            displayLog(startLog());
            var successTasks = new List<Task>();
            foreach (var task in tasks)
            {
                // The continuation is collected rather than the task itself, so the WaitAll below
                // also covers the per-letter result line written by displayFinished.
                successTasks.Add(task.ContinueWith(displayFinished));
                displayLog(getLogText(task.NumberOf, task.MailOut.DocumentName));
                task.Start();
            }

            Task.WaitAll(successTasks.ToArray());

            displayLog("    ");
            // IsFaulted is tested before Result, so Result is never read from a faulted task. The
            // two predicates are exact opposites, so the counts sum to tasks.Count.
            displayLog(finishLog(tasks.Count(task => !task.IsFaulted && task.Result != null && task.Result.IsOK), tasks.Count(task => task.IsFaulted || task.Result == null || !task.Result.IsOK)));                
        }

        private string letterPlurals(int count)
        {
            // Picks the Russian form of "letter" that agrees with the count. The three forms are
            // passed in the order singular, few, many.
            return StringUtils.GetNumEnding(count, new[] {"письмо", "письма", "писем"});
        }

        private string startLog()
        {
            return makeLog("СТАРТ", $"процесс отправки писем. Всего писем: {tasks.Count}");
        }

        private string finishLog(int sended, int notSended)
        {
            return $"ИТОГ: отправлено {sended} {letterPlurals(sended)}, не отправлено {notSended} {letterPlurals(notSended)}.";
        }

        private string getLogText(int numberOf, string content)
        {
            return makeLog("ОТПРАВКА", $"письмо №{numberOf} → {content}");
        }

        private string failLog(int numberOf, string reason)
        {
            return makeLog("ОШИБКА", $"письмо №{numberOf} не отправлено. Причина: {reason}");
        }

        private string successLog(int number)
        {
            return makeLog("УСПЕХ", $"письмо №{number} отправлено");
        }

        private string makeLog(string prefix, string content)
        {
            // Produces local time, a space, the prefix, a colon and the content, ending with a
            // period.
            return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + prefix + ": " + content + ".";
        }


        /// <summary>
        /// Runs after each task ends. A cancelled task logs nothing, and a faulted task logs its
        /// exception message. Otherwise the response decides between a success line and a failure
        /// line carrying the response message.
        /// </summary>
        private void displayFinished(Task<SendLetterResponse> task)
        {
            // The pattern match gives access to NumberOf and skips any task that isn't a
            // SendingTask.
            if (!(task is SendingTask errorTask)) return;

            if (errorTask.IsCanceled)
            {
                return;
            } 
            
            if (errorTask.IsFaulted)
            {
                displayLog(failLog(errorTask.NumberOf, task.Exception.Message));
                return;
            }
            
            if (task.Result.IsOK)
            {
                displayLog(successLog(errorTask.NumberOf));
            }
            else
            {
                displayLog(failLog(errorTask.NumberOf, task.Result.Message));
            }
        }
    }
}
