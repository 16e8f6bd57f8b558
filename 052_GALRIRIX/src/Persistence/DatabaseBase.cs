using DataAccess;
using MasterStore;
using GALRIRIX.SyncData;
using System;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;

namespace Persistence
{
    /// <summary>
    /// База данных
    /// </summary>
    internal abstract class DatabaseBase : IDisposable
    {
        /// <summary>
        /// Логгер
        /// </summary>
        public Logger Logger { get; set; }

        /// <summary>
        /// Строка подключения
        /// </summary>
        public string ConnectionString { get; protected set; }

        /// <summary>
        /// Соединение с базой данных
        /// </summary>
        public OleDbConnection Connection { get; protected set; }

        /// <summary>
        /// Транзакция
        /// </summary>
        public OleDbTransaction Transaction { get; protected set; }

        /// <summary>
        /// Связи в БД
        /// </summary>
        public RelationSet Relations { get; protected set; }

        /// <summary>
        /// Схема таблиц из БД
        /// </summary>
        public DataTable TableColumns { get; protected set; }

        /// <summary>
        /// Информация по таблицам, используемым в синхронизации
        /// </summary>
        public TableInfo[] ListTableInfo { get; set; }

        /// <summary>
        /// Открывает соединение
        /// </summary>
        public OleDbConnection OpenConnection()
        {
            // A closed or broken connection is replaced by a new one, and any transaction on the
            // old one is lost.
            if (Connection == null || Connection.State != ConnectionState.Open)
            {
                Connection = new OleDbConnection(ConnectionString);
                Connection.Open();
            }
            return Connection;

        }
        /// <summary>
        /// Создает транзакцию
        /// </summary>
        public void BeginTransaction2()
        {
            // Commands reuse this transaction through ExecuteCommand until commit or rollback.
            Transaction = this.OpenConnection().BeginTransaction();
        }

        /// <summary>
        /// Подтверждает транзакцию
        /// </summary>
        public void CommitTransaction()
        {
            if (Transaction != null)
            {
                Transaction.Commit();
                // Clearing the field after disposal lets a second commit or rollback do nothing.
                Transaction.Dispose();
                Transaction = null;
            }
        }

        /// <summary>
        /// Откатывает транзакцию
        /// </summary>
        public void RollbackTransaction()
        {
            if (Transaction != null)
            {
                Transaction.Rollback();
                Transaction.Dispose();
                Transaction = null;
            }
        }

        /// <summary>
        /// Загружает связи между таблицами из базы
        /// </summary>
        public void LoadRelations()
        {
            this.OpenConnection();
            // An open connection is needed before reading the relation schema.
            Relations = RelationSet.GetFromDataBase(Connection);
        }

        /// <summary>
        /// Создает таблицу
        /// </summary>
        /// <param name="name">Имя таблицы</param>
        /// <param name="columns">Новые поля</param>
        public void CreateTable(string name, ColumnSync[] columns)
        {
            string command = BuildCreateTableSql(name, columns);
            ExecuteCommand(command);
        }

        /// <summary>
        /// Выполняет команду
        /// </summary>
        /// <param name="cmd">Команда, которую нужно выполнить</param>
        protected void ExecuteCommand(string cmd)
        {
            this.OpenConnection();
            using (var command = Connection.CreateCommand())
            {
                command.CommandText = cmd.ToString();
                // A null transaction runs the command on its own, outside any transaction.
                command.Transaction = this.Transaction;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Удаляет связи между таблицами
        /// </summary>
        protected void DropTables()
        {
            // Despite its name this runs each relation's drop command, removing links rather than
            // tables.
            foreach (var relation in Relations.Relations)
                ExecuteCommand(relation.CommandDrop);
        }

        /// <summary>
        /// Добавляет связи между таблицами
        /// </summary>
        protected void CreateTables()
        {
            // Runs each relation's create command, restoring links removed by DropTables.
            foreach (var relation in Relations.Relations)
                ExecuteCommand(relation.CommandCreate);
        }

        /// <summary>
        /// Освобождает ресурсы
        /// </summary>
        public void Dispose()
        {
            // Closing an open connection rolls back any uncommitted transaction; the transaction
            // field itself is left set.
            if (Connection != null)
                Connection.Close();
            Connection = null;
        }

        protected static string BuildCreateTableSql(string name, ColumnSync[] columns)
        {
            StringBuilder sb_command = new StringBuilder();
            // AppendFormat treats braces in the returned text as format items, so a name
            // containing braces will throw.
            sb_command.AppendFormat(UtilsDatabase.GetQueryCreateTable(name));
            sb_command.Append(" ( ");
            for (int i = 0; i < columns.Length; i++)
            {
                // Column names are bracketed but not escaped, so a name containing ']' breaks the
                // statement.
                sb_command.AppendFormat("[{0}] {1}", columns[i].Name, columns[i].Type.Title);
                if (i < columns.Length - 1)
                    sb_command.Append(", ");
            }
            sb_command.Append(" );");
            return sb_command.ToString();
        }
    }
}
