using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.AccountCategoryUpdate
{
    /// <summary>
    /// Before an AccountCategory insert runs, moves any existing record that holds the same
    /// category_id to a fresh id, so the insert does not clash.
    /// </summary>
    public class AccountCategoryIdUpdate
    {
        private static ILog log = LogManager.GetLogger(typeof(AccountCategoryIdUpdate));

        #region Методы

        /// <summary>
        /// Проверяет, является ли запрос связанным со вставкой записи в таблицу AccountCategory.
        /// </summary>
        /// <param name="sqlCommandText">Текст запроса.</param>
        public bool IsInsertAccountCategoryCommand(string sqlCommandText)
        {
            // вид регулярного выражения: INSERT INTO | AccountCategory или INSERT INTO | [AccountCategory]
            string pattern = @"INSERT(\s)+INTO(\s)+(AccountCategory|\[AccountCategory\])";

            bool result = System.Text.RegularExpressions.Regex.
                IsMatch(sqlCommandText, pattern, 
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase
                  | System.Text.RegularExpressions.RegexOptions.Multiline);

            return result;
        }

        /// <summary>
        /// Изменит идентификатор записи справочника,
        /// создаваемой в запросе, если такой идентификатор уже есть в базе.
        /// </summary>
        /// <param name="sqlCommand">
        /// Запрос с текстом, который создаёт запись справочника.
        /// </param>
        /// <param name="conn">Соединение с базой.</param>
        /// <param name="tr">Транзакция.</param>
        public void UpdateCategoryIdIfExist(string sqlCommand, IDbConnection conn, IDbTransaction tr)
        {
            // по типу соединения можно определить, что это будет за СУБД - oleDB или EnterpriseDB
            bool isOleDB = IsOleDB(conn);

            // получить идентификатор:
            // 1. определить позицию названия колонки category_id
            // 2. определить позицию значения в скобках, где category_id первый
            // 3. определить тип этого значения (зависит от типа СУБД)
            // 4. получить значение этого параметра
            Guid categoryId = GetCategoryId(sqlCommand, isOleDB);

            // если запись с этим идентификатором в таблице уже есть, 
            // перенести существующую запись справочника на новый идентификатор
            if (IsExistAccountCategoryWithId(categoryId, conn, tr))
            {
                // A new random id is assigned to the existing record. The incoming insert then
                // keeps its own id.
                Guid newCategoryId = Guid.NewGuid();

                log.InfoFormat("Перенос записи справочника AccountCategory с идентификатором {0} в {1}..",
                                categoryId, newCategoryId);

                // Only the AccountCategory row's key changes. Any rows elsewhere that reference
                // the old id are not touched by this method.
                UpdateAccountCategoryId(categoryId, newCategoryId, conn, tr);

                log.InfoFormat("..запись справочника перенесена.", categoryId, newCategoryId);
            }
        }

        /// <summary>
        /// Получить идентификатор вставляемый в запросе из 1-ой позиции значения 
        /// после названия колонки category_id.
        /// Колонка и её значения располагается - первыми в списках названий колонок и значений.
        /// </summary>
        /// <param name="sqlCommand">Запрос.</param>
        /// <param name="isOleDB">Признак того, что соединение - с OleDb.
        /// В противном случае значит, что соединение с EnterpriseDB.</param>
        /// <returns>Идентификатор категории.</returns>
        private Guid GetCategoryId(string sqlCommand, bool isOleDB)
        {
            // нет позиции с названием "AccountCategory" -> выкидывает исключение.
            int accountCategoryPos = sqlCommand.IndexOf("AccountCategory", 0, StringComparison.OrdinalIgnoreCase);
            // The search is case-insensitive and finds the first occurrence, so the first bracket
            // after it is taken to be the column list.
            if (accountCategoryPos == -1)
                throw new ArgumentException("Запрос не связан с таблицей AccountCategory.");

            // если нет скобок после позиции начала названия AccountCategory -> выкидывает исключение.
            int openBracketPos = sqlCommand.IndexOf("(", accountCategoryPos);
            if (openBracketPos == -1)
            {
                throw new ArgumentException("Запрос не создаёт новые записи в базе данных.");
            }
            int closeBracketPos = sqlCommand.IndexOf(")", openBracketPos);
            if (closeBracketPos == -1)
            {
                throw new ArgumentException("Запрос не создаёт новые записи в базе данных.");
            }

            // получить диапазон с списком колонок
            string columnsList = sqlCommand.Substring(openBracketPos + 1, (closeBracketPos - openBracketPos) - 1).ToLower();
            // удалить из него пробелы
            columnsList = System.Text.RegularExpressions.Regex.Replace(columnsList, @"\s", "");

            // если колонки "category_id" нет в таблице -> возникнет исключение.
            int categoryIdIndex = GetColumnIndex(columnsList);

            // Quoted string values are delimited by a double quote when OleDb is used, and by a
            // single quote otherwise.
            var stringIndicator = isOleDB ? '\"' : '\'';
            List<string> valueList = GetValuesFromHeadAfter(sqlCommand, stringIndicator);
            // This relies on the values listed in the same order as the columns. The value must
            // parse as a Guid once its quotes are removed, or the Guid constructor throws.
            string categoryId = valueList[categoryIdIndex].Trim(stringIndicator);
            return new Guid(categoryId);
        }

        /// <summary>
        /// Проверить соединение на использование OleDb.
        /// </summary>
        /// <param name="conn">Соединение.</param>
        private bool IsOleDB(IDbConnection conn)
        {
            // если тип соединения совпадает с oleDB, то вернуть true, в противном - false.
            return conn.GetType().Equals(typeof(System.Data.OleDb.OleDbConnection));
        }

        /// <summary>
        /// Находит индекса колонки с названием category_id, 
        /// в списке названий колонок, перечисленных в запросе.
        /// </summary>
        /// <param name="columnsList">Список названий колонок.</param>
        /// <returns>Индекс колонки с названием category_id.</returns>
        private int GetColumnIndex(string columnsList)
        {
            // An exact match after lowercasing and removing spaces is needed. A bracketed name
            // such as [category_id] would not match.
            string[] splitArray = columnsList.Split(',');
            for (int i = 0; i < splitArray.Length; i++)
                if (splitArray[i] == "category_id")
                    return i;
            throw new ArgumentException("Колонки category_id нет в таблице.");
        }

        /// <summary>
        /// Получить список значений, начиная с блока скобок, следующего после values.
        /// </summary>
        /// <param name="sqlCommand">Запрос, из которого будут браться значения.</param>
        /// <param name="stringIndicator">Символ, обрамляющий значения строк.</param>
        /// <returns>Список значений.</returns>
        private List<string> GetValuesFromHeadAfter(string sqlCommand, char stringIndicator)
        {
            // определить 1-ую позицию скобок, после *(допустим) интсрукции VALUE
            int firstBracetIndex = sqlCommand.IndexOf(")", 0);
            if (firstBracetIndex == -1)
                throw new ArgumentException("Запрос не создаёт новые записи в базе данных.");

            int valuesIndex = sqlCommand.IndexOf("values", firstBracetIndex, StringComparison.OrdinalIgnoreCase);
            if (valuesIndex == -1)
                throw new ArgumentException("Запрос не создаёт новые записи в базе данных.");

            int openBracerIndex = sqlCommand.IndexOf("(", valuesIndex);
            if (openBracerIndex == -1)
                throw new ArgumentException("Запрос не создаёт новые записи в базе данных.");


            // от 1-ой позиции скобок, после values, обрезать строку до конца.
            string columnsList = sqlCommand.Substring(openBracerIndex + 1);

            // пробегается и обрабатывает кавычки пробелы, запятые, скобки и всё остальное по категориям.
            bool isStringValue = false;
            var currentValue = new StringBuilder();
            var valueList = new List<string>();
            for (int i = 0; i < columnsList.Length; i++)
            {
                char symbol = columnsList[i];

                // является признаком начала и конца строки
                if (!isStringValue && symbol == stringIndicator)
                {
                    isStringValue = true;

                }
                else if (isStringValue && symbol == stringIndicator)
                {
                    // является признаком конца строки либо 
                    // дублирования строковых кавычек
                    if (i > 0)
                    {
                        // если до этого идёт кавычка -> двойные строковые кавычки
                        // в противном случае строка закончилась
                        if (columnsList[i - 1] == stringIndicator)
                        {
                            currentValue.Append(symbol);
                        }
                        else
                        {
                            isStringValue = false;
                        }
                    }
                    else
                    {
                        throw new NotSupportedException("Признак нахождения в области с кавычками, должен быть равен false по умолчанию.");
                    }
                }
                else if (!isStringValue && symbol == ')')
                {
                    valueList.Add(currentValue.ToString());
                    currentValue.Clear();
                    // значит конец блока скобок со значениями
                    break;
                }
                else if (isStringValue && symbol == ')')
                {
                    currentValue.Append(symbol);
                }
                else if (!isStringValue && symbol == ',')
                {
                    valueList.Add(currentValue.ToString());
                    currentValue.Clear();
                }
                else if (isStringValue && symbol == ',')
                {
                    currentValue.Append(symbol);
                }
                else if (!isStringValue && symbol == ' ')
                {
                    // пробелы вне строковых значений пропускаются
                }
                else
                {
                    currentValue.Append(symbol);
                }
            }

            return valueList;
        }

        /// <summary>
        /// Проверяет, есть ли запись в таблице AccountCategory с заданным идентификатором.
        /// </summary>
        /// <param name="categoryId">Идентификатор записи справочника.</param>
        /// <param name="conn">Соединение с базой данных.</param>
        /// <param name="tr">Транзакция.</param>
        /// <returns>
        /// Признак того, что запись с заданным идентификатором, есть в таблице AccountCategory.
        /// </returns>
        private bool IsExistAccountCategoryWithId(Guid categoryId, IDbConnection conn, IDbTransaction tr)
        {
            var query = new StringBuilder();
            query.Append("SELECT ");

            // тип возвращаемого значения COUNT зависит от СУБД
            query.Append(IsOleDB(conn)
                             ? "COUNT(*) "
                             : "COUNT(*)::int ");

            query.Append("FROM AccountCategory WHERE category_id = @category_id");

            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = query.ToString();
                    command.Transaction = tr;

                    // добавить параметры
                    this.AddParameter(command, "@category_id", DbType.Guid, categoryId);

                    // выполнить запрос
                    object result = command.ExecuteScalar();

                    // если результат получен, проверить количество записей
                    if (result != DBNull.Value)
                    {
                        int recordCount = (int)result;

                        // если count задействует менее одной записи, то возвратить false
                        return recordCount > 0;
                    }
                    return false;
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при нахождении записи справочника, по идентификатору", ex);
            }
        }

        /// <summary>
        /// Изменяет идентификатор записи в таблице справочника AccountCategory на указанный
        /// </summary>
        /// <param name="oldCategoryId">Текущий идентификатор записи.</param>
        /// <param name="newCategoryId">Новый идентификатор записи.</param>
        /// <param name="conn">Соединение с базой данных.</param>
        /// <param name="tr">Транзакция.</param>
        private void UpdateAccountCategoryId(Guid oldCategoryId, Guid newCategoryId, IDbConnection conn, IDbTransaction tr)
        {
            var query = new StringBuilder();
            query.Append("UPDATE AccountCategory ");
            query.Append("SET category_id = @new_category_id ");
            query.Append("WHERE category_id = @old_category_id");

            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = query.ToString();
                    command.Transaction = tr;

                    // добавить параметры
                    this.AddParameter(command, "@new_category_id", DbType.Guid, newCategoryId);

                    this.AddParameter(command, "@old_category_id", DbType.Guid, oldCategoryId); ;

                    // выполнить запрос
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при изменении идентификатора записи справочника.", ex);
            }
        }

        /// <summary>
        /// Добавляет новый параметр в коллекцию параметров команды для SQL-запроса.
        /// </summary>
        /// <param name="command">Команда.</param>
        /// <param name="paramName">Имя параметра.</param>
        /// <param name="paramType">Тип параметра.</param>
        /// <param name="paramValue">Значение параметра.</param>
        private void AddParameter(IDbCommand command, string paramName, DbType paramType, object paramValue)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = paramName;
            parameter.DbType = paramType;
            parameter.Value = paramValue;
            command.Parameters.Add(parameter);
        }

        #endregion
    }
}
