/*
 * Reads and writes rows of the psPhoto table through a BinaryAdapter bound to the shared
 * DbConnectionManager.Connection, and keeps an encrypted settings blob in one fixed row of that
 * table. Insert, update and delete each open a ReadCommitted transaction and commit after the
 * batch. On any failure they roll back and rethrow as DataAccessException; loading runs without a
 * transaction. EnsureInitialized must run before the settings are used: it configures
 * SettingsStore, loads or creates the fixed row and hands its bytes to the store. If that fails it
 * falls back to RefreshStoredData, which writes the store's current bytes back through
 * UpdateModifiedRows.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using App.Storage;
using CreditorRegistry;
using DataSync;

namespace DataAccess
{
    /// <summary>
    /// ComVisible exposes the type to COM, but COM clients cannot call static members, and every
    /// member of this class is static.
    /// </summary>
    [ComVisible(true)]
    public class DocumentDataAccess
    {
        private static log4net.ILog log = LogFactory.GetLogger();

        /// <summary>
        /// Set only at the end of a fully successful EnsureInitialized, so a call that throws
        /// leaves it false and the next call repeats the whole setup.
        /// </summary>
        private static bool IsInitialized = false;

        /// <summary>
        ///  Сохранить добавленные строки
        /// </summary>
        /// <param name="dtcph"></param>
        public static void InsertAddedRows(psPhoto dtcph)
        {
            // Declared outside the try so the catch block can reach the transaction and roll it
            // back.
            BinaryAdapter customPSPhotoTable = null;
            try
            {
                customPSPhotoTable = new BinaryAdapter(ref DbConnectionManager.Connection);
                customPSPhotoTable.Transaction = customPSPhotoTable.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // Unlike the update path, no InsertCommand is assigned here; the one already on
                // the DataAdapter is enlisted so its writes belong to the transaction committed
                // below.
                customPSPhotoTable.DataAdapter.InsertCommand.Transaction = customPSPhotoTable.Transaction;
                // GetChanges copies only the rows in the Added state, or returns null when there
                // are none; the rows inside dtcph are not touched by this method and stay Added.
                DataTable insertedPSPhotoTable = dtcph.Items.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(customPSPhotoTable.DataAdapter, insertedPSPhotoTable);
                // If UpdateTable throws, Commit is skipped and the catch rolls back the whole
                // batch rather than leaving part of it written.
                customPSPhotoTable.Transaction.Commit();
            }
            catch (Exception ex)
            {
                Exception err = ex;
                // If the adapter constructor or BeginTransaction throws, there is no transaction
                // to roll back.
                if (customPSPhotoTable != null && customPSPhotoTable.Transaction != null)
                    customPSPhotoTable.Transaction.Rollback();
                // The original exception is kept as the inner exception; callers only see
                // DataAccessException carrying the save-error text.
                throw new DataAccessException(StringTable.SaveDataError(), err);
            }
        }

        /// <summary>
        /// Сохранить измененные строки
        /// </summary>
        /// <param name="dtcph"></param>
        public static int UpdateModifiedRows(psPhoto dtcph)
        {
            BinaryAdapter customPSPhotoTable = null;
            try
            {
                customPSPhotoTable = new BinaryAdapter(ref DbConnectionManager.Connection);
                customPSPhotoTable.Transaction = customPSPhotoTable.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The UpdateCommand is taken from the BinaryAdapter before the transaction is
                // attached to it; swapping these two lines would set the transaction on a command
                // that is then replaced.
                customPSPhotoTable.DataAdapter.UpdateCommand = customPSPhotoTable.UpdateCommand;
                customPSPhotoTable.DataAdapter.UpdateCommand.Transaction = customPSPhotoTable.Transaction;
                // Only rows in the Modified state are sent, and the count UpdateTable reports is
                // returned to the caller after the commit.
                int rowCount = DbAdapterHelper.UpdateTable(customPSPhotoTable.DataAdapter, dtcph.Items.GetChanges(DataRowState.Modified));
                customPSPhotoTable.Transaction.Commit();
                return rowCount;
            }
            catch (Exception ex)
            {
                Exception err = ex;
                if (customPSPhotoTable != null && customPSPhotoTable.Transaction != null)
                    customPSPhotoTable.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateDataError(), err);
            }
        }

        /// <summary>
        ///  Загрузить данные по коду
        /// </summary>
        /// <param name="pFillUID"></param>
        /// <returns></returns>
        public static psPhoto LoadById(Guid pFillUID)
        {
            // Logged at warning level with the class name put into the message format, on every
            // load, including those made by FindSingle, EnsureInitialized and RefreshStoredData.
            log.WarnFormat(StringTable.LoadingTableMessage(), typeof(DocumentDataAccess).Name);

            try
            {
                psPhoto resultTable = new psPhoto();
                BinaryAdapter customPSPhotoTable = new BinaryAdapter(ref DbConnectionManager.Connection);
                // The select command comes from the AdapterBase view of the BinaryAdapter and gets
                // the id as a value parameter before the fill.
                customPSPhotoTable.DataAdapter.SelectCommand = ((AdapterBase)customPSPhotoTable).SelectCommand;
                DbAdapterHelper.AddValueParameter(customPSPhotoTable.DataAdapter.SelectCommand, StringTable.IdParameterName(),
                    RecordHelper.ToDbValue(pFillUID));
                // No transaction is used for reading; an id with no match gives an empty psPhoto,
                // not an exception.
                customPSPhotoTable.DataAdapter.Fill(resultTable);
                return resultTable;
            }
            catch (Exception throwEx)
            {
                Exception err = throwEx;
                throw new DataAccessException(StringTable.LoadDataError(), err);
            }
        }
        /// <summary>
        /// Удалить данные по коду
        /// </summary>
        /// <param name="pGuidClaimDoc"></param>
        /// <returns></returns>
        public static int DeleteById(Guid pGuidClaimDoc)
        {
            BinaryAdapter customPSPhotoTable = null;
            try
            {
                customPSPhotoTable = new BinaryAdapter(ref DbConnectionManager.Connection);
                customPSPhotoTable.Transaction = customPSPhotoTable.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // Here the BinaryAdapter's own DeleteCommand is run directly with ExecuteNonQuery,
                // bypassing the DataAdapter, so the transaction and the id parameter have to be
                // set on it.
                customPSPhotoTable.DeleteCommand.Transaction = customPSPhotoTable.Transaction;
                DbAdapterHelper.AddValueParameter(customPSPhotoTable.DeleteCommand, StringTable.DeleteIdParameterName(), RecordHelper.ToDbValue(pGuidClaimDoc));
                // rowCount is the number of rows the delete reported; 0 means no row had that id,
                // and that is still committed and not treated as an error.
                int rowCount = customPSPhotoTable.DeleteCommand.ExecuteNonQuery();
                customPSPhotoTable.Transaction.Commit();
                return rowCount;
            }
            catch (Exception ex)
            {
                Exception err = ex;
                if (customPSPhotoTable != null && customPSPhotoTable.Transaction != null)
                    customPSPhotoTable.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteDataError(), err);
            }
        }

        /// <summary>
        ///  Получить единственную строку по коду
        /// </summary>
        /// <param name="param1_param2"></param>
        /// <returns></returns>
        public static psPhoto.psPhotoRow FindSingle(Guid param1_param2)
        {
            try
            {
                // A failure inside LoadById already arrives as a DataAccessException and is
                // wrapped once more here with the find-row text.
                psPhoto customPSPhotoTable = LoadById(param1_param2);
                psPhoto.psPhotoRow resultRow;
                // Zero rows and more than one row both give null, so a caller cannot tell a
                // missing id from a duplicate one.
                if (customPSPhotoTable.Items.Rows.Count == 1)
                {
                    resultRow = customPSPhotoTable.Items[0];
                    return resultRow;
                }
                return null;
            }
            catch (Exception ex1)
            {
                Exception err = ex1;
                throw new DataAccessException(StringTable.FindRowError(), err);
            }
        }

        /// <summary>
        /// Загрузить или создать хранимые данные и проверить их
        /// </summary>
        public static void EnsureInitialized()
        {
            if (!DocumentDataAccess.IsInitialized)
            {
                // SettingsStore gets its folder name and value type before any bytes are read into
                // it below.
                SettingsStore.FolderName(StringTable.InitializationMessage());
                SettingsStore.ValueType(typeof(FieldOption));
                // The key built from 1 identifies the single settings row; RefreshStoredData looks
                // up the same key.
                psPhoto customPSPhotoTable = DocumentDataAccess.LoadById(CommonHelpers.GuidFromLong(1L));
                psPhoto.psPhotoRow customPSPhotoRow;
                byte[] imageBytes;
                if (customPSPhotoTable.Items.Rows.Count == 1)
                {
                    customPSPhotoRow = customPSPhotoTable.Items[0];
                }
                else
                {
                    // Any row count other than one leads here: a new row with that key and null
                    // Data is inserted at once, so RefreshStoredData can later find and update it.
                    customPSPhotoTable = new psPhoto();
                    customPSPhotoRow = customPSPhotoTable.Items.NewpsPhotoRow();
                    customPSPhotoRow.UID = CommonHelpers.GuidFromLong(1L);
                    customPSPhotoRow.SetDataNull();
                    customPSPhotoTable.Items.AddpsPhotoRow(customPSPhotoRow);
                    InsertAddedRows(customPSPhotoTable);
                }

                // A null Data column becomes a null array, as on the first run right after the
                // insert above.
                if (!customPSPhotoRow.IsDataNull())
                {
                    imageBytes = customPSPhotoRow.Data;
                }
                else
                {
                    imageBytes = null;
                }

                try
                {
                    // If ReadEncryptedBytes returns false or throws, RefreshStoredData writes the
                    // store's current bytes over the row; an exception from RefreshStoredData
                    // itself is not caught and leaves IsInitialized false.
                    if (!SettingsStore.Instance().ReadEncryptedBytes(imageBytes))
                    {
                        DocumentDataAccess.RefreshStoredData();
                    }
                }
                catch (Exception)
                {
                    DocumentDataAccess.RefreshStoredData();
                }
                DocumentDataAccess.IsInitialized = true;
            }
        }
        /// <summary>
        /// Обновить хранимые данные
        /// </summary>
        public static void RefreshStoredData()
        {
            // Looks up the same fixed row as EnsureInitialized and does nothing when it is
            // missing, which is why EnsureInitialized inserts the row first.
            psPhoto customPSPhotoTable = DocumentDataAccess.LoadById(CommonHelpers.GuidFromLong(1L));
            if (customPSPhotoTable.Items.Rows.Count == 1)
            {
                psPhoto.psPhotoRow customPSPhotoRow = customPSPhotoTable.Items[0];

                // The row's Data is replaced with the store's encrypted bytes and saved as a
                // modified row in its own transaction.
                byte[] imageBytes = SettingsStore.Instance().GetEncryptedBytes();

                customPSPhotoRow.Data = imageBytes;
                DocumentDataAccess.UpdateModifiedRows(customPSPhotoTable);
            }
        }
    }
}
