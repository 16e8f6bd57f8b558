using System;
using System.Data;
using System.Data.OleDb;
using System.Text;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ContactUpdate
{
	/// <summary>
	/// Скрипт обновления работника с 3.210.4 до 3.220
	/// </summary>
	public class WorkerUpdate32104To3220
	{
		private readonly ILog log = LogManager.GetLogger(typeof (WorkerUpdate32104To3220));

		private IDbConnection c;
		private IDbTransaction t;

		/// <summary>
		/// Обновить базу данных
		/// </summary>
		/// <param name="connection">Соединение с базой данных</param>
		/// <param name="updateTrans">Транзакция обновления</param>
		public void Update(IDbConnection connection, IDbTransaction updateTrans)
		{
			log.InfoFormat("Начало обновления работников версии {0}", "3.210.4 -- 3.220");
			c = connection;
			t = updateTrans;
			UpdateWorker();
		}

		/// <summary>
		/// Обновить работников: перенести их в контрагенты, удалить поля Ф.И.О. и добавить СНИЛС
		/// </summary>
		private void UpdateWorker()
		{
			// Order matters. Workers get contact ids, matching Contact rows are inserted, and only
			// then can contact_id be made NOT NULL and keyed. The name columns are dropped last
			// because the insert copies them.
			AddWorker();
			AddAllWorkerToContact();
			AddWorkerContactFK();
			DeleteNameFieldsWorker();
			AddSnilsWorker();
		}

		/// <summary>
		/// Создать контрагента для работников
		/// </summary>
		private void AddWorker()
		{
			// Every selected worker gets a fresh Guid, replacing a null id, an empty id or one
			// pointing at a missing contact.
			WorkerDS worker = GetWorkerForContact(t);
			foreach (WorkerDS.WorkerRow row in worker.Worker)
				row.contact_id = Guid.NewGuid();

			IDbDataAdapter adapter = c.GetAdapter();
			adapter.TableMappings.Add("Table", "Worker");
			// The adapter writes back only the modified rows through this UPDATE, mapping the
			// contact_id and worker_id columns by source name.
			adapter.UpdateCommand = UpdateContactIdInWorker(t);
			adapter.UpdateCommand.Transaction = t;
			adapter.Update(worker);
		}

		/// <summary>
		/// Вставить всех работников в контрагенты
		/// </summary>
		private void AddAllWorkerToContact()
		{
			using (IDbCommand cmd = InsertAllWorkerToContact(t))
			{
				try
				{
					cmd.ExecuteNonQuery();
				}
				catch (Exception ex)
				{
					throw new BOException("Произошла ошибка при переносе данных из работников в контрагенты", ex);
				}
			}
		}

		/// <summary>
		/// Создать команду для внесения всех работников в контрагенты
		/// </summary>
		private IDbCommand InsertAllWorkerToContact(IDbTransaction t)
		{
			IDbCommand ins = c.CreateCommand();
			ins.Transaction = t;
			// NOT EXISTS keeps the insert repeatable: workers whose contact already exists are not
			// inserted twice. Names and author are copied before the name columns are dropped.
			ins.CommandText =
				@"INSERT INTO Contact (contact_id, type_id, firstname, lastname, middlename, author)
				SELECT w.contact_id, @type_id, w.firstname, w.lastname, w.middlename, w.author FROM Worker as w
				WHERE NOT EXISTS (SELECT * FROM Contact as c WHERE c.contact_id = w.contact_id)";
			// Every migrated worker gets this fixed contact type id.
			ins.AddParameterWithValue("@type_id", new Guid("00000001-0000-0000-0000-000000000000"), DbType.Guid);
			return ins;
		}

		/// <summary>
		/// Получить работников без связанного контрагента
		/// </summary>
		private WorkerDS GetWorkerForContact(IDbTransaction t)
		{
			using (IDbCommand select = c.CreateCommand())
			{
				select.Transaction = t;
				IDbDataAdapter selectAdapter = c.GetAdapter();
				select.CommandText =
					@"SELECT * FROM Worker WHERE contact_id is NULL
					OR contact_id = @empty_id 
					OR NOT EXISTS(SELECT * FROM Contact WHERE Contact.contact_id = Worker.contact_id)";
				select.AddParameterWithValue("@empty_id", Guid.Empty, DbType.Guid);
				selectAdapter.SelectCommand = select;
				selectAdapter.TableMappings.Add("Table", "Worker");
				WorkerDS w = new WorkerDS();
				selectAdapter.Fill(w);
				return w;
			}
		}

		/// <summary>
		/// Создать команду обновления ключей контрагентов в таблице работников
		/// </summary>
		private IDbCommand UpdateContactIdInWorker(IDbTransaction t)
		{
			IDbCommand update = c.CreateCommand();
			update.Transaction = t;
			update.CommandText = "UPDATE Worker SET contact_id=@contact_id WHERE worker_id = @worker_id";
			update.AddParameterWithoutValue("@contact_id", DbType.Guid, 0, "contact_id");
			update.AddParameterWithoutValue("@worker_id", DbType.Guid, 0, "worker_id");

			return update;
		}

		/// <summary>
		/// Создать ключи для работника
		/// </summary>
		private void AddWorkerContactFK()
		{
			try
			{
				using (IDbCommand makeFieldReqCmd = c.CreateCommand())
				{
					makeFieldReqCmd.Transaction = t;
					// On OleDb the NOT NULL text is assigned but never executed; the next
					// command's CommandText replaces it. Only the non-OleDb branch runs the
					// statement.
					if (c is OleDbConnection)
						makeFieldReqCmd.CommandText = MakeOLEDBFieldNotNullable();
					else
					{
						makeFieldReqCmd.CommandText = MakeFieldNotNullable();
						makeFieldReqCmd.ExecuteNonQuery();
					}
				}

				using (IDbCommand correctEvent = c.CreateCommand())
				{
					correctEvent.Transaction = t;
					// OleDb gets a plain cascading key; other providers get the DEFERRABLE
					// INITIALLY IMMEDIATE form.
					if (c is OleDbConnection)
						correctEvent.CommandText = AddFKOfWorkerAndContact();
					else
						correctEvent.CommandText = MakeFKDeferrable();
					correctEvent.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new BOException("Произошла ошибка при создании ограничений таблицы работников", ex);
			}
		}

		private string AddFKOfWorkerAndContact()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("ALTER TABLE Worker ");
			sb.Append("ADD CONSTRAINT Worker_Contact_FK FOREIGN KEY (contact_id) ");
			sb.Append("REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE;");
			return sb.ToString();
		}

		/// <summary>
		/// Сделать поле в базе OLEDB обязательным для заполнения
		/// </summary>
		/// <returns>Запрос для создания</returns>
		private string MakeOLEDBFieldNotNullable()
		{
			StringBuilder makeFieldRequired = new StringBuilder();
			makeFieldRequired.Append("ALTER TABLE Worker ");
			makeFieldRequired.Append("ALTER COLUMN contact_id GUID NOT NULL;");
			return makeFieldRequired.ToString();
		}

		/// <summary>
		/// Сделать поле обязательным для заполнения
		/// </summary>
		/// <returns>Запрос для создания</returns>
		private string MakeFieldNotNullable()
		{
			StringBuilder makeFieldRequired = new StringBuilder();
			makeFieldRequired.Append("ALTER TABLE Worker ");
			makeFieldRequired.Append("ALTER COLUMN contact_id SET NOT NULL;");
			return makeFieldRequired.ToString();
		}

		/// <summary>
		/// Создать отложенное ограничение в БД для работников
		/// </summary>
		/// <returns>Отложенный запрос</returns>
		private string MakeFKDeferrable()
		{
			StringBuilder makeFKDeferrable = new StringBuilder();
			makeFKDeferrable.Append("ALTER TABLE Worker ");
			makeFKDeferrable.Append("ADD CONSTRAINT Worker_Contact_FK FOREIGN KEY (contact_id) ");
			makeFKDeferrable.Append("REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE DEFERRABLE INITIALLY IMMEDIATE;");
			return makeFKDeferrable.ToString();
		}

		/// <summary>
		/// Удалить остатки полей ФИО у работника
		/// </summary>
		private void DeleteNameFieldsWorker()
		{
			using (IDbCommand deleteFields = AlterWorkerDeleteNameFields(t))
			{
				deleteFields.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Удалить поля Ф.И.О. у работника
		/// </summary>
		private IDbCommand AlterWorkerDeleteNameFields(IDbTransaction t)
		{
			IDbCommand cmd = c.CreateCommand();
			cmd.Transaction = t;
			// The two branches differ only in DROP COLUMN syntax: OleDb takes a list after one
			// DROP COLUMN, while the other form repeats DROP COLUMN for each column.
			if (c is OleDbConnection)
				cmd.CommandText = "ALTER TABLE Worker DROP COLUMN firstname, lastname, middlename";
			else
				cmd.CommandText = "ALTER TABLE Worker DROP COLUMN firstname, DROP COLUMN lastname, DROP COLUMN middlename;";
			return cmd;
		}

		/// <summary>
		/// Создать поле СНИЛС для работника
		/// </summary>
		private void AddSnilsWorker()
		{
			using (IDbCommand cmd = AlterWorkerAddSnils(t))
			{
				cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Добавить поле СНИЛС для работника
		/// </summary>
		private IDbCommand AlterWorkerAddSnils(IDbTransaction t)
		{
			IDbCommand cmd = c.CreateCommand();
			cmd.Transaction = t;
			// The snils column is 14 characters wide, and the column type differs by provider.
			if (c is OleDbConnection)
				cmd.CommandText = "ALTER TABLE Worker ADD COLUMN snils TEXT(14)";
			else
				cmd.CommandText = "ALTER TABLE Worker ADD COLUMN snils varchar(14)";
			return cmd;
		}
	}
}
