using MIRENOR.App.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace MIRENOR.App.Core.WinOpenFileDialog
{
    /// <summary>
    /// Checks picked paths against one expected extension; the compare ignores case, so ".TXT"
    /// matches ".txt", and a path with no extension never matches.
    /// </summary>
    internal class SelectFileController
    {
        /// <summary>
        /// Расширение выбираемых файлов.
        /// </summary>
        /// <remarks>Формат расширения должен начинаться с точки. Пример: ".txt".</remarks>
        private string _awaitingExtension;

        /// <summary>
        /// Владелец диалоговых окон с сообщениями оператору.
        /// </summary>
        private IWin32Window _owner;

        /// <summary>
        /// Список последних принятых файлов.
        /// </summary>
        /// <remarks>
        /// Этот список формируется при закрытии диалогового окна открытия файлов.
        /// </remarks>
        private string[] _lastAcceptedFiles;

        /// <summary>
        /// The extension is not checked here; an empty or null value surfaces only later, as an
        /// exception from the first check or message method.
        /// </summary>
        private SelectFileController(string awaitingExtension, IWin32Window owner)
        {
            _awaitingExtension = awaitingExtension;
            _owner = owner;
        }

        public static SelectFileController GetController(string awaitingExtension, IWin32Window owner)
        {
            return new SelectFileController(awaitingExtension, owner);
        }

        /// <summary>
        /// Handler for the single-file dialog's FileOk; setting Cancel keeps the dialog open so the
        /// operator can pick again instead of closing with a wrong file.
        /// </summary>
        public void OnSelectOneFile_FileOk(object sender, CancelEventArgs e)
        {
            if (sender is OpenFileDialog)
            {
                OpenFileDialog senderObj = (OpenFileDialog)sender;

                // An empty FileName is let through with no check and no warning.
                if (!string.IsNullOrEmpty(senderObj.FileName))
                {
                    if (!CanSelectOneFile(senderObj.FileName, _awaitingExtension))
                    {
                        ShowWarningCantSelectOneFile(senderObj.FileName, _awaitingExtension, _owner);
                        // Диалоговое окно не закроем
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Handler for multi-select FileOk; the dialog is kept open only when none of the picked
        /// files fit, while a partial match closes it after a warning.
        /// </summary>
        public void OnSelectMultipleFile_FileOk(object sender, CancelEventArgs e)
        {
            if (sender is OpenFileDialog)
            {
                OpenFileDialog senderObj = (OpenFileDialog)sender;

                // Проверим, если выбрано хотя бы 1 вообще
                if (senderObj.FileNames.Any())
                {
                    // Определим корректные и некорректные файлы
                    List<string> acceptedFiles = new List<string>();
                    List<string> rejectedFiles = new List<string>();
                    // Both lists are passed in freshly created, since the fill method throws on a
                    // non-empty list.
                    FillMultipleSelectedFilesAfterOpenFileDialog(
                        senderObj.FileNames,
                        _awaitingExtension,
                        acceptedFiles,
                        rejectedFiles);

                    // Обработка если есть отвергнутые файлы = некорректное расширение
                    if (rejectedFiles.Any())
                    {
                        // Проверим, если выбраны только корректные
                        if (acceptedFiles.Any())
                        {
                            // Есть нормальные выбранные есть нет - проинформируем
                            ShowSomeFilesAcceptedMessage(
                                acceptedFilesNum: acceptedFiles.Count,
                                allFilesNum: senderObj.FileNames?.Length ?? 0,
                                awaitingFileExtension: _awaitingExtension,
                                owner: _owner);
                        }
                        else
                        {
                            // Нет ни одного принятого
                            ShowNoAcceptedFilesMessage(_awaitingExtension, _owner);

                            // Диалоговое окно не закроем
                            e.Cancel = true;
                        }
                    }

                    // Обновим список принятых файлов
                    _lastAcceptedFiles = acceptedFiles.ToArray();
                }
            }
        }

        /// <summary>
        /// Проверяет, что нам подходит только один конкретный выбранный файл.
        /// </summary>
        private static bool CanSelectOneFile(string selectedFilePath, string awaitingFileExtension)
        {
            // Without an expected extension every file would be rejected, so this throws instead
            // of reporting a mismatch.
            if (string.IsNullOrEmpty(awaitingFileExtension))
            {
                throw new ArgumentNullException("Для проверки выбранного файла по расширению задайте его в аргументе awaitingFileExtension.");
            }

            // Получаем расширение выбранного файла
            string fileExtension = Path.GetExtension(selectedFilePath);

            // Path.GetExtension returns the last dot part with its dot, so "a.tar.gz" yields
            // ".gz"; the expected value must therefore include the leading dot.
            return string.Equals(fileExtension, awaitingFileExtension, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Показывает предупреждение об указании неверного файла.
        /// </summary>
        private static void ShowWarningCantSelectOneFile(string selectedFilePath, string awaitingFileExtension, IWin32Window owner = null)
        {
            // Сообщение пользователю
            if (string.IsNullOrEmpty(awaitingFileExtension))
            {
                throw new ArgumentNullException("Для проверки выбранного файла по расширению задайте его в аргументе awaitingFileExtension.");
            }

            // TrimStart('.') plus ToUpper turns ".pdf" into "PDF" for the message.
            string message = $"Для продолжения работы программы выберите файл в формате {awaitingFileExtension.TrimStart('.').ToUpper()}.";

            AlertHelper.Warning(owner, message);
        }

        /// <summary>
        /// Метод возвращает список принятых для работы выбранных файлов.
        /// </summary>
        public string[] GetValidSelectedFiles(string[] allSelectedFiles)
        {
            // Определим корректные и некорректные файлы
            if (_lastAcceptedFiles == null)
            {
                // Данные не проверены, проверяем.
                List<string> acceptedFiles = new List<string>();
                // Rejected files are collected only because the fill method requires the list;
                // they are not used here.
                List<string> rejectedFiles = new List<string>();

                FillMultipleSelectedFilesAfterOpenFileDialog(
                    allSelectedFiles,
                    _awaitingExtension,
                    acceptedFiles,
                    rejectedFiles);

                // Caches the result, so later calls return this array whatever files they are
                // given.
                _lastAcceptedFiles = acceptedFiles.ToArray();
            }

            // Once set, by this method or by the multi-select handler, this array is returned as
            // is, even if allSelectedFiles differs.
            return _lastAcceptedFiles;
        }

        /// <summary>
        /// Определяет корректные и некорректные файлы из предложенного списка.
        /// </summary>
        /// <remarks>
        /// Так как файлы, что мы получаем от компонента выбора файлов Win Forms , уже от HDD, мы можем к ним применить LINQ.
        /// </remarks>
        /// <param name="selectedFiles">Все выбранные файлы.</param>
        /// <param name="awaitingFileExtension">Расширение файлов, что мы примем к обработке.</param>
        /// <param name="acceptedFiles">Перечень файлов, что оператор выбрал корректно.</param>
        /// <param name="rejectedFiles">Перечень файлов, что оператор выбрал некорректно.</param>
        private static void FillMultipleSelectedFilesAfterOpenFileDialog(
            IEnumerable<string> selectedFiles,
            string awaitingFileExtension,
            List<string> acceptedFiles,
            List<string> rejectedFiles)
        {
            if (string.IsNullOrEmpty(awaitingFileExtension))
            {
                throw new ArgumentNullException("Для фильтрации файлов по расширению задайте его в аргументе awaitingFileExtension.");
            }

            // Callers must pass empty lists; results are appended, so leftovers from earlier calls
            // would be mixed in.
            if (acceptedFiles == null || acceptedFiles.Any())
            {
                throw new ArgumentNullException("В аргументе acceptedFiles должен быть задан пустой список.");
            }

            if (rejectedFiles == null || rejectedFiles.Any())
            {
                throw new ArgumentNullException("В аргументе rejectedFiles должен быть задан пустой список.");
            }

            // Every path goes to exactly one list, so the two counts always add up to the number
            // of input paths, duplicates included.
            foreach (var filePath in selectedFiles)
            {
                // Получаем расширение выбранного файла
                string fileExtension = Path.GetExtension(filePath);

                if (string.Equals(fileExtension, awaitingFileExtension, StringComparison.OrdinalIgnoreCase))
                {
                    acceptedFiles.Add(filePath);
                }
                else
                {
                    rejectedFiles.Add(filePath);
                }
            }
        }

        /// <summary>
        /// Уведомляет о том, что не все документы выбраны.
        /// </summary>
        private static void ShowSomeFilesAcceptedMessage(
            int acceptedFilesNum,
            int allFilesNum,
            string awaitingFileExtension,
            IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(awaitingFileExtension))
            {
                throw new ArgumentNullException("Для фильтрации файлов по расширению задайте его в аргументе awaitingFileExtension.");
            }

            // This message is shown only for a partial match, so at least one file must have been
            // accepted.
            if (acceptedFilesNum <= 0)
            {
                throw new ArgumentException("Количество добавляемых файлов должно быть положительным числом.");
            }

            if (allFilesNum <= 0)
            {
                throw new ArgumentException("Общее количество файлов должно быть положительным числом.");
            }

            // Сообщение пользователю
            StringBuilder messageSb = new StringBuilder();
            string ext = awaitingFileExtension.TrimStart('.').ToUpper();
            messageSb
                .AppendFormat("Не все выбранные документы имеют формат {0}.", ext)
                .AppendLine();
            // Counting agrees with the total, not the accepted count: "2 из 5 документов", "1 из
            // 21 документа".
            var docsWord = GetWordEnding(allFilesNum, "а", "ов", "ов");
            messageSb.AppendFormat("Будет добавлено {0} из {1} документ{2}.",
                acceptedFilesNum, allFilesNum, docsWord);

            AlertHelper.Warning(owner, messageSb.ToString());
        }

        /// <summary>
        /// Уведомляет о том, что не выбрано ни одного подходящего файла.
        /// </summary>
        private static void ShowNoAcceptedFilesMessage(string awaitingFileExtension, IWin32Window owner = null)
        {
            if (string.IsNullOrEmpty(awaitingFileExtension))
            {
                throw new ArgumentNullException("Для фильтрации файлов по расширению задайте его в аргументе awaitingFileExtension.");
            }

            // Сообщение пользователю
            StringBuilder messageSb = new StringBuilder();
            string ext = awaitingFileExtension.TrimStart('.').ToUpper();
            messageSb
                .AppendFormat("Среди выбранных файлов нет {0}-документов.", ext)
                .AppendLine();
            messageSb.AppendFormat("Для продолжения работы программы выберите файлы в формате {0}.", ext);

            AlertHelper.Warning(owner, messageSb.ToString());
        }

        /// <summary>
        /// Возвращает слово с окончанием, соответствующим переданному числу.
        /// </summary>
        /// <param name="number">Число, к которомц будет подбираться слово.</param>
        /// <param name="one">Вариант окончания для числа "1".</param>
        /// <param name="few">Вариант окончания для числа "2"-"4".</param>
        /// <param name="many">Вариант окончания для числа "5"-"нет".</param>
        private static string GetWordEnding(int number, string one, string few, string many)
        {
            // Russian plural rule: 11 to 19 always take the "many" form (11 → "many", 21 → "one",
            // 23 → "few", 25 → "many"). Negative numbers give negative remainders and fall to
            // "many".
            int mod100 = number % 100;
            if (mod100 >= 11 && mod100 <= 19)
            {
                return many;
            }

            int mod10 = number % 10;
            if (mod10 == 1)
            {
                return one;
            }
            else
            {
                if (mod10 >= 2 && mod10 <= 4)
                {
                    return few;
                }
                else
                {
                    return many;
                }
            }
        }
    }
}
