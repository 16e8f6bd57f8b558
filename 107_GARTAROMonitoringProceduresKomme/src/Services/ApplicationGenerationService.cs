/*
 * Builds the HTML text of application documents for Word and prepares names and paths for saving
 * them. Each document starts with the settings' Word header and styles, followed by the head/body
 * boundary. GenerateContentAsOne joins several documents into one body, with a page break between
 * them. GenerateContentSingle wraps one document and closes the body and html. GetShortDebtorName
 * and PrepareFolderPath turn a debtor name into a short name and normalize the target folder path.
 */
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Services
{
    public class ApplicationGenerationService
    {
        private const string PAGE_SPLITTER = "<br clear=all style='mso-special-character:line-break;page-break-before:always;mso-break-type:section-break'>";
        private const string END_HEAD_START_BODY = "</head><body>";
        private const string END_BODY_END_HTML = "</body></html>";

        /// <summary>
        /// Обрабатывает и генерирует список заявлений в одном файле
        /// </summary>
        /// <param name="generationModels"></param>
        /// <param name="settings"></param>
        /// <returns></returns>
        public string GenerateContentAsOne(List<ApplicationGenerationModel> generationModels, ApplicationGenerationSettings settings)
        {
            // An empty list yields only the header, styles and "</head><body>".
            string docContent = settings.HeaderForWord + settings.Styles + END_HEAD_START_BODY;
            // Starts true, so no splitter goes before the first item. It is set to false after
            // each item, so a splitter goes before every later item. For 3 items the output is A,
            // splitter, B, splitter, C.
            bool isNotFirst = true;
            foreach (ApplicationGenerationModel item in generationModels)
            {
                if (!isNotFirst)
                {
                    docContent += PAGE_SPLITTER;
                }
                docContent += item.DocumentContent;
                isNotFirst = false;
            }

            return docContent;
        }

        /// <summary>
        /// Обрабатывает и генерирует одно заявление с заданными параметрами
        /// </summary>
        /// <param name="generationModel"></param>
        /// <param name="settings"></param>
        /// <returns></returns>
        public string GenerateContentSingle(ApplicationGenerationModel generationModel, ApplicationGenerationSettings settings)
        {
            string docContent = settings.HeaderForWord + settings.Styles + END_HEAD_START_BODY;
            
            docContent += generationModel.DocumentContent;

            docContent += END_BODY_END_HTML;
            return docContent;
        }

        internal string GetShortDebtorName(ProcedureInfo procedure)
        {
            // Only the type names "РИ", "РД" and "УД" are treated as a person's name. Every other
            // name is handled as a company name.
            bool isHumanProcedureType = procedure.ProcedureTypeName.Equals("РИ")
                                     || procedure.ProcedureTypeName.Equals("РД")
                                     || procedure.ProcedureTypeName.Equals("УД");
            if (isHumanProcedureType) // for human name
            {
                // Runs of spaces produce no empty parts. With 0 or 1 parts the result is those
                // parts joined, so it is the single word or an empty string. Parts after the third
                // are ignored. For example, "Surname Name Patronymic" gives "Surname_NP", and
                // "Surname Name" gives "Surname_N".
                string[] fio = procedure.DebtorName.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (fio.Length < 2) return string.Join("_", fio);
                if (fio.Length == 2) return string.Format("{0}_{1}", fio[0], fio[1].ElementAt(0));
                else return string.Format("{0}_{1}{2}", fio[0], fio[1].ElementAt(0), fio[2].ElementAt(0));
            }
            else // for company name
            {
                // Removes guillemets and double quotes and trims the ends, then turns each inner
                // space into an underscore. For example, ООО «Alpha Beta» gives ООО_Alpha_Beta,
                // and two spaces in a row give two underscores.
                string shortDebtorName = procedure.DebtorName.Replace("«", "").Replace("»", "").Replace("\"", "").Trim();
                return shortDebtorName.Replace(" ", "_");
            }
        }

        internal void PrepareFolderPath(ApplicationGenerationSettings saveToPathInfo)
        {
            // Throws if the settings object is null or its path is null or empty.
            if (string.IsNullOrEmpty(saveToPathInfo?.PathToSave)) throw new ArgumentNullException("Параметр путь до папки ФХ не может быть пустым!");
            // Changes the passed settings object in place: forward slashes become backslashes and
            // the ends are trimmed. For example, " D:/out/x " becomes "D:\\out\\x".
            saveToPathInfo.PathToSave = saveToPathInfo.PathToSave.Replace("/", "\\").Trim();
        }
    }
}
