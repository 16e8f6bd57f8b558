/*
 * Base class for types that query through a data adapter. The constructor rejects a null
 * connection, builds a parameter extension for it and takes the adapter from that extension. Each
 * command setter also puts the command on the adapter when one exists, so the field and the
 * adapter hold the same command.
 */
using System.Data;

namespace App.ClaimQueries
{
    public abstract class DbAdapterBase
    {

        protected readonly IDbConnection connection;


        protected readonly IDbTransaction transaction;


        /// <summary>
        /// Not readonly, so a subclass may replace it; each command setter checks it for null
        /// before copying the command to it.
        /// </summary>
        protected IDbDataAdapter adapter;


        protected readonly GARTARO.DBHelpers.IDbParamExtension parameterExtension;


        private System.Data.IDbCommand insertCommand;

        protected System.Data.IDbCommand InsertCommand()
        {
            return insertCommand;
        }

        /// <summary>
        /// Stores the command and mirrors it onto the adapter; the select, update and delete
        /// setters follow the same pattern.
        /// </summary>
        protected void InsertCommand(System.Data.IDbCommand value)
        {
            insertCommand = value;
            if (adapter != null)
            {
                adapter.InsertCommand = insertCommand;
            }
        }


        private System.Data.IDbCommand selectCommand;

        protected System.Data.IDbCommand SelectCommand()
        {
            return selectCommand;
        }

        protected void SelectCommand(System.Data.IDbCommand value)
        {
            selectCommand = value;
            if (adapter != null)
            {
                adapter.SelectCommand = selectCommand;
            }
        }


        private System.Data.IDbCommand updateCommand;

        protected System.Data.IDbCommand UpdateCommand()
        {
            return updateCommand;
        }

        protected void UpdateCommand(System.Data.IDbCommand value)
        {
            updateCommand = value;
            if (adapter != null)
            {
                adapter.UpdateCommand = updateCommand;
            }
        }


        private System.Data.IDbCommand deleteCommand;

        public System.Data.IDbCommand DeleteCommand()
        {
            return deleteCommand;
        }

        /// <summary>
        /// Unlike the other command accessors, this pair is public.
        /// </summary>
        public void DeleteCommand(System.Data.IDbCommand value)
        {
            deleteCommand = value;
            if (adapter != null)
            {
                adapter.DeleteCommand = deleteCommand;
            }
        }


        public DbAdapterBase(System.Data.IDbConnection connection)
        {
            if (connection == null)
            {
                throw new System.ArgumentNullException(App.Resources.StringTable.BRT());
            }
            this.connection = connection;

            // The extension has to be created first, because the adapter is obtained from it.
            parameterExtension = GARTARO.DBHelpers.DBExtensionFactory.Create(this.connection);
            adapter = parameterExtension.GetAdapter();
        }

    }
}
