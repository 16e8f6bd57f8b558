using System.Collections.Generic;
using System.Linq;

namespace Persistence
{
    /// <summary>
    /// Менеджер импортируемых данных.
    /// </summary>
    /// <typeparam name="T">Сущность.</typeparam>
    public abstract class RowImporterBase<T> : IItemReader<T>
    {
        #region Методы проверки загрузки
        /// <inheritdoc/>
        public string ReadHeader()
        {
            // Uses the WPF clipboard, which must be called from an STA thread.
            return System.Windows.Clipboard.GetText();
        }

        #endregion

        /// <summary>
        /// Читает перечень счетов из строки.
        /// </summary>
        /// <param name="text">Исходная строка.</param>
        /// <returns>Счета из коллекции.</returns>
        protected abstract IEnumerable<string[]> SplitLines(string text);

        /// <summary>
        /// Определяет принадлежит ли данная строка заголовку таблицы импорта.
        /// </summary>
        /// <param name="fields">Строка таблицы импорта</param>
        /// <returns>Результат проверки - принадлежит ли данная строка заголовку таблицы импорта</returns>
        protected abstract bool IsHeaderRow(string[] fields);

        /// <summary>
        /// Определяет корректность строки.
        /// </summary>
        /// <param name="text">Строка</param>
        /// <returns>Корректность строки</returns>
        public abstract bool Contains(string text);

        /// <summary>
        /// Выводит сообщение о формате списка, когда данных нет.
        /// </summary>
        protected abstract void ShowExample();

        /// <summary>
        /// Выводит сообщение с инструкциями о формате списка.
        /// </summary>
        protected abstract void ShowHelp();

        /// <summary>
        /// Читает данные из буфера обмена.
        /// </summary>
        /// <returns>Данные из буфера обмена.</returns>
        public IEnumerable<T> ReadAll()
        {
            // В случае, если буфер не пуст начинаем разбирать данные.
            string text = ReadHeader();
            // ReadAll is an iterator, so none of this, including the message boxes, runs until the
            // caller enumerates it.
            if (Contains(text))
            {
                // rows is enumerated twice, once by Any and once by foreach. SplitLines must
                // therefore return a sequence that can be read again.
                var rows = SplitLines(text);

                // Отлавливаем только корректные строки.
                bool invalidRows = rows.Any(IsInvalid);

                // One bad row aborts the whole import, so nothing is yielded and only help is
                // shown.
                if (invalidRows)
                {
                    ShowHelp();
                    yield break;
                }

                // The count is reset on each enumeration so line numbers start again from 1.
                CurrentLine = 0;
                foreach (string[] fields in rows)
                {
                    // The count goes up before the header check, so numbers match the pasted lines
                    // after empty lines are dropped.
                    CurrentLine++;

                    // Пропускаем заголовок.
                    if (IsHeaderRow(fields))
                    {
                        // Any row that looks like a header is skipped, not just the first one.
                        continue;
                    }

                    yield return ReadItem(fields);
                }
            }
            else
            {
                // Blank clipboard text gives the example message and yields nothing.
                ShowExample();
            }
        }

        /// <summary>
        /// Определяет некорректность строки.
        /// </summary>
        /// <param name="fields">Строка</param>
        /// <returns>Некорректность строки</returns>
        private bool IsInvalid(string[] fields)
        {
            // Used with Any in ReadAll, so the first failing row stops the check.
            return !this.ContainsAll(fields);
        }

        /// <summary>
        /// Считает строки начиная со строки идущей за заголовком.
        /// </summary>
        public abstract T ReadItem(string[] fields);

        /// <summary>
        /// Проверяет, что строка является валидной.
        /// </summary>
        /// <param name="fields">Проверяемая строка.</param>
        /// <returns>Результат проверки строки.</returns>
        public abstract bool ContainsAll(string[] fields);

        /// <summary>
        /// Read by ReadItem to stamp each record with its line number.
        /// </summary>
        protected int CurrentLine;
    }
}
