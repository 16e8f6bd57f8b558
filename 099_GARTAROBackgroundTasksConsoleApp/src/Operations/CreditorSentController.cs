/*
 * Sends one finished report to a procedure's creditors by e-mail. SentSingleReportToCreditors
 * copies the stored .doc into a temporary file in the procedure folder and has the controller
 * convert it to PDF. It then builds a CreditorSentModel from data read through
 * ReportSentCreditorsDAO: the subject comes from GetSubject, and the body comes from
 * PrepareMessageText, which uses GetGenitive for the debtor's name. SentReportByRSEM hands the
 * model to the RSEM module. Each step is reported through WriteMessage to both the log and
 * controller.SendMessage. The temporary .doc is removed on every exit path.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.IO;
using System.Linq;

using System.Data;
using GARTARO.MassReport.Data;

using OBVEVO.Common;
using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Data;

using GARTARO.BackgroundTasks.ConsoleApp.Core.Models;

using OBVEVO.Domain;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.FileStorage;

using OBVEVO.Domain.MassReport.PacketReport;
using OBVEVO.Domain.MassReport.CreditorSent;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Operations
{
    /// <summary>
    /// Сервис отправки отчетности кредиторам
    /// </summary>
    class CreditorSentController
    {
        private const string CHECK_FILE_IN_FM_TEXT = "Проверка отчёта в файловом хранилище";
        private const string CONVERT_TO_PDF_TEXT = "Конвертирование отчёта в PDF";
        private const string COLLECTION_DATA_FOR_SENDING_TEXT = "Сбор данных для отправки";
        private const string SEND_CREDITORS_TEXT = "Отправка отчёта кредиторам";
        private const string FINAL_TEXT = "Закончили отправку отчёта кредиторам";

        /// <summary>
        /// Отправка одного отчета кредиторам по электронной почте
        /// </summary>
        /// <param name="reportInfo">Информация об отчета</param>
        public static bool SentSingleReportToCreditors(Report reportInfo, List<SentReportCreditor> creditors, GenerationReportAuPhysicalController controller)
        {
            // This short label is used only in the error text, so the log line names the debtor
            // and the procedure type.
            string incognitoProcedure = $"{reportInfo.DebtorName} ({reportInfo.ProcedureShortName})";

            // A fixed temporary name in the procedure folder. File.Copy below is called without
            // overwrite, so it throws if a previous run left this file behind.
            string wordPath = Path.Combine(controller.GetProcedureFolderPath(reportInfo.ManProcId), "_temp.doc");
            try
            {
                WriteMessage(controller, CHECK_FILE_IN_FM_TEXT);
                // For Stored the source path is empty and File.Copy throws, which goes through
                // the catch and is rethrown.
                File.Copy(GetReportPathInStorage(reportInfo, controller), wordPath);

                // For statuses ordered after Ready, the copy's attributes are reset to Normal. A
                // read-only flag copied from the stored file would otherwise make File.Delete in
                // the finally block fail.
                if(reportInfo.Status > ReportStatus.Ready)
                    File.SetAttributes(wordPath, FileAttributes.Normal);

                WriteMessage(controller, CONVERT_TO_PDF_TEXT);
                string pdfPath = controller.ConvertReportToPdf(wordPath, controller.GetWordApplication());

                // An empty path from the converter ends the send with false rather than an
                // exception. The finally block still deletes the temporary .doc and writes
                // FINAL_TEXT.
                if(string.IsNullOrEmpty(pdfPath))
                    return false;

                WriteMessage(controller, COLLECTION_DATA_FOR_SENDING_TEXT);

                var messageModel = ReportSentCreditorsDAO.GetMessageModelInfo(reportInfo.ManProcId);
                CreditorSentModel sentData = new CreditorSentModel()
                {
                    Subject = GetSubject(messageModel.FullDebtorName, messageModel.VerdictNumber),
                    Message = PrepareMessageText(messageModel, creditors),
                    Creditors = creditors,
                    Document = File.ReadAllBytes(pdfPath),
                    DocumentName = reportInfo.FileName,
                    DebtorFullName = messageModel.FullDebtorName,
                    DebtorINN = reportInfo.INN,
                    ManagerInfo = ReportSentCreditorsDAO.GetManagerModelInfo(reportInfo.ManProcId)
                };

                // A manager without an e-mail aborts the send before anything is sent. The
                // exception goes through the catch below, which logs it and rethrows it to the
                // caller.
                if(string.IsNullOrEmpty(sentData.ManagerInfo.Email))
                    throw new Exception($"Неподходящая электронная почта АУ");

                WriteMessage(controller, SEND_CREDITORS_TEXT);
                // The RSEM call reports success as a null or empty string. Any other text is an
                // error description, which is shown and turns into a false result.
                string sentResult = SentReportByRSEM(sentData);

                if(!string.IsNullOrEmpty(sentResult))
                {
                    WriteMessage(controller, "ОШИБКА при отправке отчета: " + sentResult);
                    return false;
                }

                // The PDF is kept as <procedure folder>/<Report folder>/<FileName>.pdf. Copy with
                // overwrite followed by delete replaces any PDF from an earlier send, which
                // File.Move would refuse to do.
                string newPdfPath = Path.Combine(
                    Path.Combine(
                        controller.GetProcedureFolderPath(reportInfo.ManProcId),
                        AMAFileStorageExtension.GetFolderName(AMAFileStorage.Report)),
                    reportInfo.FileName + ".pdf");
                File.Copy(pdfPath, newPdfPath, true);
                File.Delete(pdfPath);
            }
            catch(Exception ex)
            {
                WriteError(controller, ex, "Произошла ошибка при отправке отчета по процедуре " + incognitoProcedure + " кредиторам");
                // A bare throw rethrows the original exception with its stack trace, after the
                // error has reached both the log and the controller.
                throw;
            }
            finally
            {
                // This runs after success, after either return false, and after the rethrow, so
                // the temporary .doc never outlives the call.
                if(File.Exists(wordPath))
                    File.Delete(wordPath);
                WriteMessage(controller, FINAL_TEXT);
            }

            return true;
        }

        /// <summary>
        /// Отправка сообщения в консоль и в БД с результатами
        /// </summary>
        /// <param name="controller">Контроллер бакграунда</param>
        /// <param name="messageText">Текст сообщения</param>
        private static void WriteMessage(GenerationReportAuPhysicalController controller, string messageText)
        {
            // Every progress message goes to both the log file and the console, and the controller
            // receives the same text.
            Logs<CreditorSentController>.LogInfo(messageText);
            controller.SendMessage(messageText);
        }

        /// <summary>
        /// Отправка информации об ошибке в консоль и в БД с результатами
        /// </summary>
        /// <param name="controller">Контроллер бакграунда</param>
        /// <param name="ex">Исключение</param>
        /// <param name="errorText">Текст сообщения</param>
        private static void WriteError(GenerationReportAuPhysicalController controller, Exception ex, string errorText)
        {
            Logs<CreditorSentController>.LogError(errorText, ex);
            controller.SendMessage(errorText);
        }

        /// <summary>
        /// Получить абсолютный путь к файлу отчета в файловом хранилище
        /// </summary>
        /// <param name="report">Отчет</param>
        /// <param name="controller">Контроллер бакграунда</param>
        /// <returns></returns>
        private static string GetReportPathInStorage(Report report, GenerationReportAuPhysicalController controller)
        {
            // Stored reports have no path here. Callers get an empty string rather than an
            // exception from this method.
            if(report.Status == ReportStatus.Stored)
                return string.Empty;
            return Path.Combine(
                controller.GetProcedureFolderPath(report.ManProcId),
                AMAFileStorageExtension.GetFolderName(AMAFileStorage.Report),
                report.FileName + ".doc");
        }

        /// <summary>
        /// Отправить сообщение по электронной почте
        /// </summary>
        /// <param name="sentData">Модель данныъ для отправки</param>
        /// <returns></returns>
        public static string SentReportByRSEM(CreditorSentModel sentData)
        {
            // A fresh module is created per send and disposed as soon as SendByCreditorModel
            // returns.
            using(var rsemModule = new valvinia.mod.rsem.binded.RSEMModule(new RsemModuleBridge()))
            {
                return rsemModule.SendByCreditorModel(sentData);
            }
        }

        /// <summary>
        /// Получить тему сообщения
        /// </summary>
        /// <param name="fullDebtorName">ФИО Должника</param>
        /// <param name="verdictNumber">Номер процедуры</param>
        /// <returns></returns>
        public static string GetSubject(string fullDebtorName, string verdictNumber)
        {
            // The name is split on single spaces into surname, given name and patronymic. It
            // expects at least a surname and a given name. With only two parts, fio[2] stays null
            // and is passed to ShortName that way.
            string[] fio = new string[3];
            var debtorNameArray = fullDebtorName.Trim().Split(' ');
            fio[0] = debtorNameArray[0];
            fio[1] = debtorNameArray[1];
            if(debtorNameArray.Length == 3)
                fio[2] = debtorNameArray[2];

            // StringUtils.ShortName takes the given name, the patronymic and then the surname,
            // which is why the array is passed reordered. For "Иванов Иван Иванович" it receives
            // "Иван", "Иванович", "Иванов".
            string debtorShortName = StringUtils.ShortName(fio[1], fio[2], fio[0]);

            return $"Отчет АУ. по № {verdictNumber}. гр. {debtorShortName}";
        }

        /// <summary>
        /// Получить ФИО в родительном падеже. ФИО на вход необходимо подавать в строку, где все составляющие кроме фамилии взяты в кавычки.
        /// Например:
        /// GetGenitive("Иванов \"Иван\" Иванович", false, true);
        /// </summary>
        /// <param name="str">На вход принимает строку, состоящую из ФИО</param>
        /// <param name="isShort">true - имя сокращенно , false - нет</param>
        /// <param name="isPerson">Склонять ли строку как ФИО человека</param>
        /// <param name="isWomen">Является ли женщиной</param>
        /// <param name="isReverseFio">Нужно ли менять имя и фамилию местами</param>
        /// <returns>ФИО в родительном падеже</returns>
        private static string GetGenitive(string str, bool isShort = false, bool isPerson = true, bool isWomen = false, bool isReverseFio = false)
        {
            // Each call opens its own connection for the declension lookup and closes it when the
            // using block ends.
            using(IDbConnection connection = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var declensionDAO = DeclensionDAOFactory.CreateForPerson(connection);
                var decliner = DeclinerFactory.CreateForString(declensionDAO);
                // The decliner returns all cases; only the genitive form is used, as in "в
                // отношении должника …".
                var declineStr = decliner.GetDeclension(str, isShort, isPerson, isWomen, isReverseFio);

                return declineStr.Genitive;
            }
        }

        /// <summary>
        /// Подготовка тела письма с учетом требований РСЭМ (выбора допустимых адресатов)
        /// </summary>
        public static string PrepareMessageText(CreditorMessageModel model, List<SentReportCreditor> creditors)
        {
            var res = new StringBuilder();
            res.AppendLine("Здравствуйте!");
            res.AppendLine();

            // The declension uses the debtor's gender from the model and does not shorten the
            // name.
            string debtorGenetiveName = GetGenitive(model.FullDebtorName, false, true, model.IsDebtorWomen);
            string procName = null;
            // Codes are matched case-insensitively. "ри" and "уд" both produce the
            // property-realisation wording. Any other code leaves procName null, which string
            // interpolation prints as an empty string.
            switch(model.ProcedureShortName.ToLower()) {
                case "ри":
                case "уд":
                    procName = "реализации имущества (РИ)";
                    break;
                case "рд":
                    procName = "реструктуризации долгов (РД)";
                    break;
            }

            res.AppendLine($"В соответствии с положениями Федерального закона № 127-ФЗ «О несостоятельности (банкротстве)» направляем Вам отчет о деятельности АУ в процедуре {procName} в отношении должника {debtorGenetiveName} (дело № {model.VerdictNumber}).");

            // Only creditors with a non-empty e-mail are listed in the letter, so the list can be
            // shorter than the creditors passed in.
            List<SentReportCreditor> creditorsWithEmail = creditors.Where(c => !string.IsNullOrEmpty(c.Email)).ToList();
            if(creditorsWithEmail.Count > 0) // Кредиторов нет - не выводим этот блок
            {
                res.AppendLine();
                res.AppendLine($"Настоящее письмо предназначено для следующих кредиторов:");

                int i = 1;
                foreach(var creditor in creditorsWithEmail) // Однако список рассылки может быть и меньше созданных кредиторов - так как тут только тех, у которых есть email-ы
                {
                    // Every name except the last ends with ";" and the last ends with ".". With
                    // three creditors the endings are ";", ";", ".".
                    string comma = i == creditorsWithEmail.Count ? "." : ";";
                    res.AppendLine(creditor.CreditorName + comma);
                    i++;
                }
            }
            
            res.AppendLine();
            res.AppendLine("Обратите внимание:");
            res.AppendLine("Это автоматически сформированное письмо – отвечать на него не требуется.");
            res.AppendLine("К письму прикреплен zip-архив, содержащий отчет в формате PDF.");
            res.AppendLine();
            res.AppendLine("С уважением,");
            res.AppendLine($"Финансовый управляющий {model.FullManagerName}");
            // The contact line adapts to the data. With both phone and e-mail it shows "Тел. …,
            // e-mail: …". With only one of them it shows just that one. With neither, the line is
            // left out.
            if(!string.IsNullOrWhiteSpace(model.ManagerPhoneNumber) && !string.IsNullOrWhiteSpace(model.ManagerEmail))
                res.AppendLine($"Тел. {model.ManagerPhoneNumber}, e-mail: {model.ManagerEmail}");
            else if(!string.IsNullOrWhiteSpace(model.ManagerPhoneNumber))
                res.AppendLine($"Тел. {model.ManagerPhoneNumber}");
            else if(!string.IsNullOrWhiteSpace(model.ManagerEmail))
                res.AppendLine($"E-mail: {model.ManagerEmail}");
            res.AppendLine();
            res.AppendLine("Письмо подготовлено и направлено посредством программного продукта «Помощник арбитражного управляющего».");
            res.AppendLine();
            res.AppendLine("Если Вы НЕ желаете получать подобные письма в будущем, пожалуйста, напишите на адрес производителя программного продукта: support@vendor.example.");
    
            return res.ToString();
        }
    }
}
