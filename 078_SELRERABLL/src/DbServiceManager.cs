/*
 * Owns one database connection and the repositories that all share it. The constructor must run in
 * order: configure log4net, map the connection settings, open the connection, build the
 * repositories, then read the version, the first user id and the lookup lists that later lookups
 * read from memory. Every read of Connection checks its state and reopens it if it is closed or
 * broken. Dispose releases the underlying Db object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using AutoMapper;
using SELRERA.BLL.Repositories;
using SELRERA.DAL.DTO;
using SELRERA.DB;
using SELRERA.DB.Interfaces;
using log4net;
using log4net.Repository;

namespace SELRERA.BLL
{
    public class DbServiceManager : IDisposable
    {
        /// <summary>
        /// Static logger shared with the extension classes, for example in MergeContacts.
        /// </summary>
        internal static readonly ILog Log = LogManager.GetLogger("SELRERA.BLL");
        /// <summary>
        /// Lookup lists loaded once in the constructor and never refreshed. Name lookups by id
        /// search these in memory.
        /// </summary>
        internal IEnumerable<ContactTypeDbModel> LocalContactTypes;
        internal IEnumerable<CategoryDbModel> LocalCategories;
        internal IEnumerable<ProcedureListDbModel> LocalProcedureTypes;
        /// <summary>
        /// Id of the first user returned, or Guid.Empty when there are none. MergeContacts uses it
        /// as the fallback author.
        /// </summary>
        internal Guid FirstUser;
        private string _dbVersion;
        private Db _database;
        private IDbConnection _connection;

        public string DbVersion
        {
            get => _dbVersion;
            private set => _dbVersion = value;
        }

        #region Tables

        internal CategoryRepo Categories { get; set; }
        internal ContactRepo Contacts { get; set; }
        internal ContactTypeRepo ContactTypes { get; set; }
        internal ControlPersonRepo ControlPerson { get; set; }
        internal CreditorRegistryRepo CreditorRegistries { get; set; }
        internal DebtorAccountRepo DebtorAcconuts { get; set; }
        internal DebtorContactsRepo DebtorContacts { get; set; }
        internal DebtorRepo Debtors { get; set; }
        internal DebtorsDebtRepo DebtorsDebts { get; set; }
        internal MailInRepo MailIn { get; set; }
        internal MailOutRepo MailOut { get; set; }
        internal ManagerProcedureRepo ManagerProcedures { get; set; }
        internal ProcedureListRepo ProcedureList { get; set; }
        internal RegulationContactRepo RegulationContacts { get; set; }
        internal WorkerRepo Workers { get; set; }
        internal UserListRepo Users { get; set; }
        internal SystemTableRepo SystemTable { get; set; }

        /// <summary>
        /// Must run after the connection is assigned, because the Connection getter throws while
        /// _connection is null. Every repository receives the same connection object.
        /// </summary>
        private void InitRepos()
        {
            Categories = new CategoryRepo(Connection);
            Contacts = new ContactRepo(Connection);
            ContactTypes = new ContactTypeRepo(Connection);
            ControlPerson = new ControlPersonRepo(Connection);
            CreditorRegistries = new CreditorRegistryRepo(Connection);
            DebtorAcconuts = new DebtorAccountRepo(Connection);
            DebtorContacts = new DebtorContactsRepo(Connection);
            Debtors = new DebtorRepo(Connection);
            DebtorsDebts = new DebtorsDebtRepo(Connection);
            MailIn = new MailInRepo(Connection);
            MailOut = new MailOutRepo(Connection);
            ManagerProcedures = new ManagerProcedureRepo(Connection);
            ProcedureList = new ProcedureListRepo(Connection);
            Workers = new WorkerRepo(Connection);
            RegulationContacts = new RegulationContactRepo(Connection);
            Users = new UserListRepo(Connection);
            SystemTable = new SystemTableRepo(Connection);
        }

        #endregion

        public DbServiceManager(ConnectionInfoModel model, SELRERA.DB.DbTypes dbType = SELRERA.DB.DbTypes.Unknown)
        {
            // log4net is configured from the application configuration each time a manager is
            // constructed.
            log4net.Config.XmlConfigurator.Configure();
            IDbConnectionInfo info = new MapperConfiguration(t => t.CreateMap<ConnectionInfoModel, IDbConnectionInfo>()).CreateMapper().Map<IDbConnectionInfo>(model);
            _database = new Db(info, dbType);
            // The connection is assigned before InitRepos, which depends on it.
            Connection = _database.OpenConnection();
            InitRepos();
            // The version comes from the system-table row with key "VERSION".
            DbVersion = SystemTable.GetByKey("VERSION").Value;
            // The ?? only applies if GetAll returns null. An empty user list already yields
            // Guid.Empty through FirstOrDefault on Guid.
            FirstUser = Users.GetAll()?.Select(t => t.UserId).FirstOrDefault() ?? Guid.Empty;
            LocalContactTypes = ContactTypes.GetAll();
            LocalCategories = Categories.GetAll();
            LocalProcedureTypes = ProcedureList.GetAll();
        }

        /// <summary>
        /// Every access may reopen the connection, so callers always get one that is open or in a
        /// working state. Failures are logged and rethrown with the driver's message.
        /// </summary>
        internal IDbConnection Connection
        {
            get
            {
                if (_connection == null) throw new System.Exception("Подключение не открыто");
                var state = _connection.State;
                if (state == ConnectionState.Closed || state == ConnectionState.Broken)
                {
                    try
                    {
                        // A Broken connection is closed first, because ADO.NET requires a closed
                        // connection before Open.
                        if (state == ConnectionState.Broken) _connection.Close();
                        _connection.Open();
                    }
                    catch (System.Exception e)
                    {
                        Log.Error(e);
                        throw new System.Exception("Проблемы с подключением к базе: " + e.Message);
                    }
                }
                return _connection ?? throw new System.Exception("Подключение не открыто");
            }
            private set => _connection = value;
        }

        public void Dispose()
        {
            _database?.Dispose();
        }
    }
}
