/*
 * Links bank accounts of debtors to a contact and then enforces that link with a foreign key. The
 * code selects DeptorAccount rows whose account_contact_id matches no Contact row. It finds or
 * creates one placeholder contact (fixed last name, nine zeros as first name, Other type) and
 * points every such account at it. The accounts are saved, and then a cascading foreign key is
 * added from DeptorAccount.account_contact_id to Contact.contact_id. The connection, transaction,
 * cached contact and creation flag are instance fields, so Update must set them before the private
 * methods run. Update returns the collected change message.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.DeptorAccountUpdate
{
  /// <summary>
  /// Обновление счетов должников с версии 3.210 до версии 3.210.0
  /// </summary>
  public class DebtorAccountUpdate3210to32100
  {
    #region Private fields

    private readonly ILog log = LogManager.GetLogger(typeof(DebtorAccountUpdate3210to32100));
    // признак необходимости создания контрагента
    private bool needCreateContact = false;
    // контрагент
    private ContactDS.ContactRow contact;
    // Сообщение об изменениях
    private string changesMessage = "";
    // соединение к БД
    private IDbConnection dbConnection;
    // транзакция
    private IDbTransaction transaction;

    #endregion

    #region Public methods

    /// <summary>
    /// Обновление счетов должников
    /// </summary>
    /// <param name="connection">Соединение к БД</param>
    /// <param name="updateTrans">Транзакция</param>
    public string Update(IDbConnection connection, IDbTransaction updateTrans)
    {
      this.log.InfoFormat("Началось обновление банковских счетов версии {0}", "3.210 -- 3.210.0");
      this.dbConnection = connection;
      this.transaction = updateTrans;
      this.UpdateDeptorAccounts();
      return this.changesMessage;
    }

    #endregion

    #region Private methods

    /// <summary>
    /// Обновление банковских счетов должников
    /// </summary>
    private void UpdateDeptorAccounts()
    {
      try
      {
        // Получаем список счетов должников
        var deptorAccountDS = this.GetDeptorAccounts();
        // When no orphaned accounts exist, the save is skipped but the foreign key is still
        // created below.
        if (deptorAccountDS.DeptorAccount.Count > 0)
        {
          foreach (var row in deptorAccountDS.DeptorAccount)
          {
            // Задаем начальное значения признака необходимости создания контрагента.
            this.needCreateContact = false;
            var arbName = DeptorBO.GetDeptorName(row.deptor_id, null, null);
            // Ищем подходящую контактную информацию
            var contact = this.GetContact();
            if (this.needCreateContact)
            {
              changesMessage += string.Format("{0}\r\n", arbName);
            }
            // Устанавливаем связь счета должника и контрагента
            row.account_contact_id = contact.contact_id;
          }
          // Обновляем банковские счета
          this.UpdateDeptorAccount(deptorAccountDS);
        }
        // Устанавливаем ограничения по внешним ключам
        this.CreateForeignKey();
      }
      catch (Exception exception)
      {
        // Any failure, including one from CreateForeignKey, reaches the caller as a plain
        // Exception wrapping the BOException.
        throw new Exception("Ошибка при обновлении данных банковских счетов должника до версии 3.21", exception);
      }
    }

    /// <summary>
    /// Добавление контрагента
    /// </summary>
    /// <param name="ds">Значения из БД</param>
    private ContactDS.ContactRow AddContact(ContactDS ds)
    {
      var contactRow = ContactBO.NewContactRow(ds);
      contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Other);
      contactRow.lastname = "НЕИЗВЕСТНЫЙ БАНК";
      // "000000000" must match the filter in GetContacts so that the same placeholder is found
      // instead of created on a later run.
      contactRow.firstname = new String('0', 9);
      ds.Contact.AddContactRow(contactRow);
      // The row is inserted immediately, before any account references it; after the adapter
      // update it is no longer pending in the data set.
      this.InsertContacts(ds);//итоговый запрос на вставку
      return contactRow;
    }

    /// <summary>
    /// Получение контрагента
    /// </summary>
    private ContactDS.ContactRow GetContact()
    {
      // The database is queried only on the first call; if several matching placeholders exist,
      // the first row returned is used.
      if (this.contact == null)
      {
        var contactDS = this.GetContacts();
        if (contactDS.Contact.Count > 0)
        {
          this.contact = contactDS.Contact[0];
          this.needCreateContact = false;
        }
        else
        {
          this.contact = this.AddContact(contactDS);
          this.needCreateContact = true;
        }
      }
      return this.contact;
    }

    /// <summary>
    /// Обновление банковского счета должника
    /// </summary>
    /// <param name="ds">Счета должника</param>
    private void UpdateDeptorAccount(DeptorAccountDS ds)
    {
      try
      {
        var adapter = this.dbConnection.GetAdapter();
        adapter.TableMappings.Add("Table", "DeptorAccount");
        adapter.UpdateCommand = this.CreateUpdateCommand();
        adapter.UpdateCommand.Transaction = this.transaction;
        adapter.Update(ds);
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при обновлении банковского счета", ex);
      }
    }

    /// <summary>
    /// Добавление контрагентов
    /// </summary>
    /// <param name="ds">Контрагенты</param>
    private void InsertContacts(ContactDS ds)
    {
      var query = new StringBuilder();
      query.Append("INSERT INTO Contact (contact_id, type_id, lastname, firstname) ");
      query.Append("VALUES (@contact_id, @type_id, @lastname, @firstname)");
      try
      {
        using (var command = this.dbConnection.CreateCommand())
        {
          command.CommandText = query.ToString();
          command.Transaction = this.transaction;
          command.AddParameterWithoutValue("@contact_id", DbType.Guid, 0, "contact_id");
          command.AddParameterWithoutValue("@type_id", DbType.Guid, 0, "type_id");
          command.AddParameterWithoutValue("@lastname", DbType.String, 255, "lastname");
          command.AddParameterWithoutValue("@firstname", DbType.String, 50, "firstname");
          var adapter = this.dbConnection.GetAdapter();
          adapter.TableMappings.Add("Table", "Contact");
          adapter.InsertCommand = command;
          // Only an InsertCommand is set, so only rows in the Added state (here the single new
          // placeholder) are written.
          adapter.Update(ds);
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при создании контрагента", ex);
      }
    }

    /// <summary>
    /// Создание ссылки
    /// </summary>
    private void CreateForeignKey()
    {
      try
      {
        using (var command = this.dbConnection.CreateCommand())
        {
          command.Transaction = this.transaction;
          // The OleDb provider gets a variant without DEFERRABLE INITIALLY IMMEDIATE; every other
          // connection type gets the clause.
          command.CommandText = this.dbConnection is System.Data.OleDb.OleDbConnection ? this.GetOleDbForeignKeyQuery() : this.GetForeignKeyQuery();
          command.ExecuteNonQuery();
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при создании связи счетов должника и контрагентов", ex);
      }
    }

    /// <summary>
    /// Получение контактов
    /// </summary>
    private ContactDS GetContacts()
    {
      var query = new StringBuilder();
      query.Append("SELECT * ");
      query.Append("FROM Contact ");
      query.Append("WHERE lastname = @lastname And firstname=@firstname And type_id=@type_id");
      try
      {
        using (var command = this.dbConnection.CreateCommand())
        {
          command.CommandText = query.ToString();
          command.Transaction = this.transaction;
          var adapter = this.dbConnection.GetAdapter();
          adapter.SelectCommand = command;
          // Parameters are added in the order they appear in the WHERE clause, which matters for
          // OleDb, where placeholders are matched by position, not by name.
          adapter.SelectCommand.AddWithValue("@lastname", "НЕИЗВЕСТНЫЙ БАНК");
          adapter.SelectCommand.AddWithValue("@firstname", new String('0', 9));
          adapter.SelectCommand.AddWithValue("@type_id", DBCommon.GetGuid(DBCommon.ContactType.Other));
          var ds = new ContactDS();
          adapter.TableMappings.Add("Table", "Contact");
          adapter.Fill(ds);
          return ds;
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при получении контрагента", ex);
      }
    }

    /// <summary>
    /// Получение списка банковских счетов должников
    /// </summary>
    private DeptorAccountDS GetDeptorAccounts()
    {
      var query = new StringBuilder();
      query.Append("SELECT DA.* ");
      query.Append("FROM DeptorAccount as DA ");
      query.Append("LEFT JOIN Contact as C ON DA.account_contact_id = C.contact_id ");
      // The LEFT JOIN with this null test selects accounts whose account_contact_id is null or
      // refers to a contact that does not exist.
      query.Append("WHERE C.contact_id is null");
      try
      {
        using (var command = this.dbConnection.CreateCommand())
        {
          command.CommandText = query.ToString();
          command.Transaction = this.transaction;
          var adapter = this.dbConnection.GetAdapter();
          adapter.SelectCommand = command;
          var ds = new DeptorAccountDS();
          adapter.TableMappings.Add("Table", "DeptorAccount");
          adapter.Fill(ds);
          return ds;
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при получении счетов должника", ex);
      }
    }

    private string GetOleDbForeignKeyQuery()
    {
      var query = new StringBuilder();
      query.Append("ALTER TABLE DeptorAccount ");
      query.Append("ADD CONSTRAINT DeptorAccount_FK_Contact ");
      query.Append("FOREIGN KEY (account_contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE;");
      return query.ToString();
    }

    private string GetForeignKeyQuery()
    {
      var query = new StringBuilder();
      query.Append("ALTER TABLE DeptorAccount ");
      query.Append("ADD CONSTRAINT DeptorAccount_FK_Contact ");
      query.Append("FOREIGN KEY (account_contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE DEFERRABLE INITIALLY IMMEDIATE;");
      return query.ToString();
    }

    private IDbCommand CreateUpdateCommand()
    {
      IDbCommand deptorAccountRowUpdateCommand = this.dbConnection.CreateCommand();
      // Only the contact link is written back, matching each account by deptor_account_id; the
      // other columns are left untouched.
      deptorAccountRowUpdateCommand.CommandText = "UPDATE DeptorAccount SET account_contact_id = @account_contact_id WHERE deptor_account_id = @deptor_account_id";
      deptorAccountRowUpdateCommand.AddParameterWithoutValue("@account_contact_id", DbType.Guid, 0, "account_contact_id");
      deptorAccountRowUpdateCommand.AddParameterWithoutValue("@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
      return deptorAccountRowUpdateCommand;
    }

    #endregion
  }
}
