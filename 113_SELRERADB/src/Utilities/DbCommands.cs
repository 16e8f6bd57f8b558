/*
 * Extension methods on IDbConnection that turn attribute-mapped model classes into SQL text and
 * run it. The table name comes from MapToTableAttribute on the model type or a base type, column
 * names from MapToFieldAttribute on properties, and the row key from TableKeyAttribute. Select
 * runs a reader and fills a new model for each row through GetRow. Insert, Update and Delete build
 * one statement and pass it to ExecuteNonQuery. Values are written into the SQL as quoted literals
 * with single quotes doubled, not as command parameters. Lambda conditions go through
 * ExpressionToSqlConverter, which returns fragments in reverse order, and the query builders
 * reverse them before joining. The SQL dialect follows the runtime class of the connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using SELRERA.DB.Attributes;

// ReSharper disable InconsistentNaming
#pragma warning disable SA1124 // Do not use regions

namespace SELRERA.DB.Utilities {
    public static class DbCommands {
        #region Read Items

        /// <summary>
        ///     Запрос данных из таблицы
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="predicate">Условие выборки</param>
        /// <param name="limit">Ограничение количества возвращаемых строк</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="TSource">Тип из которого берется аттрибут с именем таблицы</typeparam>
        /// <returns>Ответ в виде IEnumerable набора из <see cref="TSource" /></returns>
        public static IEnumerable<TSource> Select<TSource>(
            this IDbConnection connection,
            Expression<Func<TSource, bool>> predicate = null,
            int? limit = null,
            IDbTransaction transaction = null
        ) where TSource : new() {
            // Any failure here, including a missing table attribute or a model mismatch in GetRow,
            // is logged and rethrown as a plain Exception that keeps only the message.
            try {
                // получение информации о таблице
                var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(typeof(TSource));
                var dbCommand = connection.CreateCommand();

                // создание запроса
                dbCommand.CommandText = CreateSelectQuery(mapToTableAttribute.TableName, predicate, limit, DbType(connection));
                // Reads accept a null transaction, unlike the write methods below.
                dbCommand.Transaction = transaction;

                // чтение данных
                using (var reader = dbCommand.ExecuteReader()) {
                    // Rows are collected into a list before returning, so the reader is already
                    // closed when the caller enumerates the result.
                    var result = new List<TSource>();
                    while (reader.Read()) {
                        result.Add(reader.GetRow<TSource>());
                    }

                    return result;
                }
            } catch (Exception ex) {
                Db.Log.Error(ex);
                throw new Exception($"Ошибка подключения {ex.Message}");
            }
        }

        #endregion

        #region Insert Items

        /// <summary>
        ///     Вставляет данные в таблицу
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="model">Экземпляр вставляемой модели</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="TSource">Модель</typeparam>
        public static void Insert<TSource>(this IDbConnection connection,
                                           TSource model,
                                           IDbTransaction transaction
        ) {
            // Every write method requires an explicit transaction; a null one fails before any SQL
            // is built.
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Insert");

            connection.ExecuteNonQuery(
                                       CreateInsertQuery(model),
                                       transaction
                                      );
        }

        /// <summary>
        ///     Вставляет данные в таблицу
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="models">Экземпляр вставляемых моделей</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="TSource">Модели</typeparam>
        public static void Insert<TSource>(this IDbConnection connection,
                                           TSource[] models,
                                           IDbTransaction transaction
        ) {
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Insert");

            var type = DbType(connection);

            // Access gets one single-row INSERT per model under the same transaction. PostgreSQL
            // gets one multi-row INSERT, which must still fit under the 2000-character limit in
            // ExecuteNonQuery, so a large batch is rejected as a whole.
            switch (type) {
                case DbTypes.MsAccess:
                    // Each single-row statement leaves out that model's empty properties, so rows
                    // inserted this way can use different column lists.
                    foreach (var model in models) {
                        connection.ExecuteNonQuery(
                                                   CreateInsertQuery(model),
                                                   transaction
                                                  );
                    }

                    break;
                case DbTypes.PostgreSql:
                    connection.ExecuteNonQuery(
                                               CreateInsertQuery(models),
                                               transaction
                                              );
                    break;
                case DbTypes.Unknown:
                    throw new Exception("Неизвестная база данных");
            }
        }

        #endregion

        #region Update Items

        /// <summary>
        ///     Обновляет данные в таблице
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="model">Экземпляр обновляемой модели</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="T">Модель</typeparam>
        public static void Update<T>(this IDbConnection connection,
                                     T model,
                                     IDbTransaction transaction
        ) {
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Update");

            // The TableKey property supplies the WHERE clause. Every other mapped property is
            // rewritten, and null ones become NULL.
            connection.ExecuteNonQuery(
                                       CreateUpdateQuery(model),
                                       transaction
                                      );
        }

        /// <summary>
        ///     Обновляет данные в таблице
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="conditionExpression">Уловия обновления</param>
        /// <param name="setExpression">Обновляемые данные</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="TSource">Модель</typeparam>
        public static void Update<TSource>(this IDbConnection connection,
                                           Expression<Func<TSource, bool>> conditionExpression,
                                           Expression<Func<TSource, bool>> setExpression,
                                           IDbTransaction transaction
        ) {
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Update");

            // получение информации о таблице
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(typeof(TSource));

            // The condition becomes the WHERE text. The set lambda's == comparisons joined by &&
            // become comma-separated assignments. For a model mapping Name to NAME and Age to AGE,
            // x => x.Name == "a" && x.Age == 3 gives SET NAME = 'a', AGE = '3'.
            connection.ExecuteNonQuery(
                                       CreateUpdateQuery(
                                                         mapToTableAttribute.TableName, conditionExpression,
                                                         setExpression
                                                        ),
                                       transaction
                                      );
        }

        #endregion

        #region Delete Items

        /// <summary>
        ///     Удаление данных из таблицы
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="model">Экземпляр удаляемой модели</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="T">Модель</typeparam>
        public static void Delete<T>(this IDbConnection connection,
                                     T model,
                                     IDbTransaction transaction
        ) {
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Delete");

            // Deletes by the key column only. The value of the first TableKey property, with
            // quotes doubled, is compared as a quoted string.
            connection.ExecuteNonQuery(
                                       CreateDeleteQuery(model),
                                       transaction
                                      );
        }

        /// <summary>
        ///     Удаление данных из таблицы
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="conditionExpression">Условия удаления</param>
        /// <param name="transaction">Транзакция</param>
        /// <typeparam name="TSource">Модель</typeparam>
        public static void Delete<TSource>(this IDbConnection connection,
                                           Expression<Func<TSource, bool>> conditionExpression,
                                           IDbTransaction transaction
        ) {
            if (transaction == null)
                throw new ArgumentNullException(nameof(transaction), "Параметр не должен быть Null для операции Delete");

            // получение информации о таблице
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(typeof(TSource));

            // The translated condition lambda supplies everything after WHERE.
            connection.ExecuteNonQuery(
                                       CreateDeleteQuery(mapToTableAttribute.TableName, conditionExpression),
                                       transaction
                                      );
        }

        #endregion

        #region Common Functions

        /// <summary>
        /// Runs every write statement and returns the affected-row count the provider reports.
        /// </summary>
        private static int ExecuteNonQuery(this IDbConnection connection,
                                           string query,
                                           IDbTransaction transaction = null
        ) {
            try {
                // Statements over 2000 characters are refused before they reach the database. This
                // exception is not a DbException, so it passes out of the catch unchanged.
                if (query.Length > 2000)
                    throw new Exception("Слишком длинный SQL запрос");

                var dbType = DbType(connection);
                // For Access, every occurrence of the words True and False anywhere in the
                // statement text is replaced with -1 and 0. This turns .NET boolean strings into
                // Access numeric values.
                if (dbType == DbTypes.MsAccess) query = query.Replace("True", "-1").Replace("False", "0");

                var dbCommand = connection.CreateCommand();

                dbCommand.CommandText = query;
                dbCommand.Transaction = transaction;

                return dbCommand.ExecuteNonQuery();
            } catch (DbException ex) {
                Db.Log.Error(ex);
                throw new Exception($"Ошибка запроса: {ex.Message}");
            }
        }

        #endregion

        #region Queries

        /// <summary>
        /// Builds one multi-row INSERT. The column list comes from the first model only. Each later
        /// model supplies values for the same mapped properties in the same GetProperties order, so
        /// the rows line up with those columns.
        /// </summary>
        private static string CreateInsertQuery<T>(T[] models) {
            var type = typeof(T);

            // получим имя модели
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(type);
            var tableName = mapToTableAttribute.TableName;

            // получение информации о модели
            var propertiesInfos = type.GetProperties();

            string columns = null;
            string values = null;
            var isFirstModel = true;

            foreach (var model in models) {
                // сформируем столбцы и значения для них
                string valueSet = null;

                foreach (var propertiesInfo in propertiesInfos) {
                    // DateTime values use a fixed invariant format and all other values use
                    // invariant-culture conversion, so the text does not depend on the machine's
                    // culture. Single quotes are doubled for the SQL literal.
                    var value = (propertiesInfo.GetValue(model) is DateTime date ? date.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : Convert.ToString(propertiesInfo.GetValue(model), CultureInfo.InvariantCulture))?.Replace("'", "''");

                    // Null and empty text become null so that they turn into DEFAULT below rather
                    // than an empty literal, which keeps every row the same width.
                    if (string.IsNullOrEmpty(value))
                        value = null;

                    var mapToFieldAttribute = GetDeepAttribute<MapToFieldAttribute>(propertiesInfo);

                    if (mapToFieldAttribute != null) {
                        // добавим имя аттрибута
                        if (isFirstModel) {
                            if (columns != null)
                                columns += ",";

                            columns += mapToFieldAttribute.PropertyName;
                        }
                    } else
                        continue;

                    // добавим значение свойства
                    if (valueSet != null)
                        valueSet += ",";

                    // Example: models (1, null) and (2, "x") mapped to A and B give INSERT INTO T
                    // (A,B) VALUES ('1',DEFAULT), ('2','x');
                    valueSet += value == null ? "DEFAULT" : $"'{value}'";
                }

                if (values != null)
                    values += ", ";

                values = values + $"({valueSet})";
                isFirstModel = false;
            }

            var query = $"INSERT INTO {tableName} ({columns}) VALUES {values};";

            return query;
        }

        /// <summary>
        /// Unlike the batch version, a null or empty value drops the column entirely. Values use
        /// plain ToString, so numbers and dates follow the current culture.
        /// </summary>
        private static string CreateInsertQuery<T>(T model) {
            var type = typeof(T);

            // получим имя модели
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(type);
            var tableName = mapToTableAttribute.TableName;

            // получение информации о модели
            var propertiesInfos = type.GetProperties();

            // сформируем столбцы и значения для них
            string columns = null;
            string values = null;

            foreach (var propertiesInfo in propertiesInfos) {
                var value = propertiesInfo.GetValue(model)?.ToString()?.Replace("'", "''");

                // Example: Id null and Name O'Neil mapped to NAME give INSERT INTO T (NAME) VALUES
                // ('O''Neil');
                if (string.IsNullOrEmpty(value))
                    continue;

                var mapToFieldAttribute = GetDeepAttribute<MapToFieldAttribute>(propertiesInfo);

                if (mapToFieldAttribute != null) {
                    // добавим имя аттрибута
                    if (columns != null)
                        columns += ",";

                    columns += mapToFieldAttribute.PropertyName;
                } else
                    continue;

                // добавим значение свойства
                if (values != null)
                    values += ",";

                values += $"'{value}'";
            }

            var query = $"INSERT INTO {tableName} ({columns}) VALUES ({values});";

            return query;
        }

        private static string CreateDeleteQuery<T>(T model) {
            var type = typeof(T);

            // получим имя модели
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(type);
            var tableName = mapToTableAttribute.TableName;

            // получение информации о модели
            // информация о ключевом поле
            var keyProperty = GetPropByAttr<TableKeyAttribute>(type);
            var mapToFieldAttribute = GetDeepAttribute<MapToFieldAttribute>(keyProperty);
            // The key value must be non-null, because ToString is called on it directly.
            var keyValue = keyProperty.GetValue(model).ToString().Replace("'", "''");
            var expression = $"{mapToFieldAttribute.PropertyName} = '{keyValue}'";

            // Example: key Id = 5 mapped to ID gives DELETE FROM T WHERE ID = '5'.
            var query = $"DELETE FROM {tableName} WHERE {expression}";

            return query;
        }

        private static string CreateDeleteQuery<T>(string tableName, Expression<Func<T, bool>> conditionExpression) {
            var queryWhere = string.Empty;

            if (conditionExpression != null) {
                var conditionBody = conditionExpression.Body;
                var conditionWhere = new List<string>();

                // The converter fills the list backwards, so it is reversed before the pieces are
                // joined.
                conditionWhere.ExtractExpression(conditionBody, false);
                conditionWhere.Reverse();
                conditionWhere.ForEach(t => { queryWhere += t; });
            }

            var query = $"DELETE FROM {tableName} WHERE {queryWhere}";

            return query;
        }

        private static string CreateUpdateQuery<T>(T model) {
            var type = typeof(T);

            // получим имя модели
            var mapToTableAttribute = GetDeepAttribute<MapToTableAttribute>(type);
            var tableName = mapToTableAttribute.TableName;

            // получение информации о модели
            var propertyInfos = type.GetProperties();

            // информация о ключевом поле
            var keyProperty = GetPropByAttr<TableKeyAttribute>(type);

            string setArgs = null;
            string whereArgs = null;

            // сформируем столбцы и значения для них
            foreach (var propertyInfo in propertyInfos) {
                var propValue = propertyInfo.GetValue(model);
                var value = propertyInfo.GetValue(model)?.ToString()?.Replace("'", "''");
                var mapToFieldAttribute = GetDeepAttribute<MapToFieldAttribute>(propertyInfo);

                if (mapToFieldAttribute == null)
                    continue;

                // A null Guid? property is left out entirely, neither set nor used as the key;
                // other null values become = NULL.
                if (propertyInfo.PropertyType == typeof(Guid?) && propValue == default)
                    continue;

                // The key goes to WHERE instead of SET, and a Guid key value is wrapped in braces
                // inside the quotes.
                if (propertyInfo == keyProperty) {
                    if (propValue is Guid)
                        whereArgs = mapToFieldAttribute.PropertyName + " = '{" + value + "}'";
                    else
                        whereArgs = mapToFieldAttribute.PropertyName + " = '" + value + "'";
                } else {
                    if (setArgs != null)
                        setArgs += ", ";

                    setArgs += mapToFieldAttribute.PropertyName + (value == null ? " = NULL" : " = '" + value + "'");
                }
            }

            // Example: key Id = 5 (ID), Name "a" (NAME) and Note null (NOTE) give UPDATE T SET
            // NAME = 'a', NOTE = NULL WHERE ID = '5';
            var query = $"UPDATE {tableName} SET {setArgs} WHERE {whereArgs};";

            return query;
        }

        private static string CreateUpdateQuery<T>(
            string tableName,
            Expression<Func<T, bool>> conditionExpression,
            Expression<Func<T, bool>> setExpression
        ) {
            string queryWhere = string.Empty;
            string querySet = string.Empty;

            if (conditionExpression != null) {
                var conditionBody = conditionExpression.Body;
                var conditionWhere = new List<string>();

                conditionWhere.ExtractExpression(conditionBody, false);
                conditionWhere.Reverse();
                conditionWhere.ForEach(t => { queryWhere += t; });
            }

            if (setExpression != null) {
                var conditionBody = setExpression.Body;
                var conditionSet = new List<string>();

                // isSet true makes && produce commas without parentheses and leaves Guid values
                // without braces.
                conditionSet.ExtractExpression(conditionBody, true);
                conditionSet.Reverse();
                conditionSet.ForEach(t => { querySet += t; });
            }

            var query = $"UPDATE {tableName} SET {querySet} WHERE {queryWhere};";

            return query;
        }

        /// <summary>
        /// predicate is dynamic so that one method accepts an Expression&lt;Func&lt;T, bool&gt;&gt;
        /// for any T; Body is bound at run time and cast to Expression.
        /// </summary>
        private static string CreateSelectQuery(
            string tableName,
            dynamic predicate,
            int? limit = null,
            DbTypes dbtype = DbTypes.MsAccess
        ) {
            string queryWhere = string.Empty;
            // Example: limit 5 gives TOP 5 for Access, placed after SELECT, and LIMIT 5 for
            // PostgreSQL, placed at the end.
            string queryLimit = !limit.HasValue ? string.Empty :
                dbtype == DbTypes.MsAccess ? $"TOP {limit}" : $"LIMIT {limit}";

            // есть ли предикат, если да, то сформируем секцию where
            if (predicate != null) {
                Expression expression = predicate.Body;
                var conditionWhere = new List<string>();
                conditionWhere.ExtractExpression(expression, false);
                conditionWhere.Reverse();

                // The WHERE keyword is added only when there is a predicate; without one the
                // statement just has extra spaces.
                queryWhere = "WHERE ";
                conditionWhere.ForEach(t => { queryWhere += t; });
            }

            switch (dbtype) {
                case DbTypes.MsAccess:
                    return $"SELECT {queryLimit} * FROM {tableName} {queryWhere}";
                case DbTypes.PostgreSql:
                    return $"SELECT * FROM {tableName} {queryWhere} {queryLimit}";
                case DbTypes.Unknown:
                    throw new Exception("Неизвестный тип базы данных");
                default:
                    return null;
            }
        }

        #endregion

        #region Extensions

        /// <summary>
        ///     Возвращает тип базы данных в соединении
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <returns>Тип базы данных</returns>
        private static DbTypes DbType(this IDbConnection connection) {
            // The dialect is decided by the runtime class of the connection, not by
            // Db.GetDbConnectionType; any other class maps to Unknown.
            switch (connection) {
                case OleDbConnection _:
                    return DbTypes.MsAccess;
                case Npgsql.NpgsqlConnection _:
                    return DbTypes.PostgreSql;
                default:
                    return DbTypes.Unknown;
            }
        }

        /// <summary>
        /// Walks up through the base types until the attribute is found, and throws once a type
        /// with no base is reached. A table lookup therefore either succeeds or throws and never
        /// returns null.
        /// </summary>
        private static TSource GetDeepAttribute<TSource>(this Type type) {
            if (type.IsDefined(typeof(TSource), true))
                return (TSource) type.GetCustomAttributes(typeof(TSource), true)
                                     .First();

            if (type.BaseType != null)
                return GetDeepAttribute<TSource>(type.BaseType);

            throw new Exception($"У класса и его предков {type.FullName} отсутствует {typeof(TSource).Name}");
        }

        /// <summary>
        ///     Возвращает первое свойство, помеченное данным аттрибутом. Если его нет - исключение
        /// </summary>
        private static PropertyInfo GetPropByAttr<TSource>(this Type type) {
            var props = type.GetProperties();

            foreach (var propertyInfo in props) {
                var attr = GetDeepAttribute<TSource>(propertyInfo);

                // The property overload returns null when the attribute is absent, so unmarked
                // properties are skipped.
                if (attr != null)
                    return propertyInfo;
            }

            throw new Exception($"У свойств класса и предков {type.FullName} отсутствует {typeof(TSource).Name}");
        }

        /// <summary>
        /// If the attribute is not on this property, looks for a public property of the same name
        /// on the declaring type's base class and repeats the check there. Returns null when the
        /// chain ends or no such property exists.
        /// </summary>
        private static TSource GetDeepAttribute<TSource>(this PropertyInfo info) {
            if (info == null)
                return default;

            if (info.IsDefined(typeof(TSource), true)) {
                return
                    (TSource) info.GetCustomAttributes(typeof(TSource), true)
                                  .First();
            }

            if (info.DeclaringType?.BaseType == null)
                return default;

            // GetProperty returns null when the base has no property of that name, which ends the
            // recursion at the null check above.
            return GetDeepAttribute<TSource>(info.DeclaringType?.BaseType.GetProperty(info.Name));
        }

        /// <summary>
        ///     Получает наименование колонки из указанного аттрибута свойства
        /// </summary>
        /// <param name="propName">Название свойства</param>
        public static string ColumnByPropertyName(this Type type, string propName) {
            // Looks only at the attributes reported for this PropertyInfo, without the same-name
            // base-class search that GetDeepAttribute does. A missing attribute throws.
            var prop = type.GetProperty(propName);
            var attr = prop
                      .GetCustomAttributes(typeof(MapToFieldAttribute), true)
                      .FirstOrDefault() as MapToFieldAttribute;

            if (attr == null)
                throw new Exception($"У свойства {type.FullName}.{prop.Name} отсутствует MapToFieldAttribute");

            return attr.PropertyName;
        }

        /// <summary>
        ///     Заполняет модель строкой из базы данных
        /// </summary>
        /// <param name="row">Строка данных из DbDataReader</param>
        /// <typeparam name="TSource">Модель</typeparam>
        /// <returns>Экземпляр модели заполненный данными из БД</returns>
        private static TSource GetRow<TSource>(this IDataReader row) where TSource : new() {
            // Fills only mapped properties. Each one is read from the row by column name, DBNull
            // becomes null, and the raw provider value is assigned with SetValue, so its runtime
            // type has to fit the property.
            var propertyInfos = typeof(TSource).GetProperties().ToList();
            var instance = new TSource();

            foreach (var propertyInfo in propertyInfos) {
                try {
                    // чтение аттрибута
                    var attrMapToField = propertyInfo.GetDeepAttribute<MapToFieldAttribute>();

                    if (attrMapToField == null)
                        continue;

                    // формирование полей модели
                    var propertyName = attrMapToField.PropertyName;
                    var value = row[propertyName];

                    if (value is DBNull)
                        value = null;

                    propertyInfo.SetValue(instance, value);
                } catch (Exception ex) {
                    Db.Log.Error(ex);
                    throw new Exception($"Модель не совпадает со строкой БД: {ex.Message}");
                }
            }

            return instance;
        }

        #endregion
    }
}
