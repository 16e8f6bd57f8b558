/*
 * Reads and updates debtor analysis rows in a DebtorsDataSet through a DebtAnalyseAdapter on the
 * shared DbConnectionManager.Connection. GetCount returns a scalar from the adapter's select
 * command. The two load methods assign one of the adapter's commands as the data adapter's select
 * command, fill a new dataset, and log and rethrow any error. UpdateMimelioData loads the rows,
 * copies values from a dictionary onto rows whose RecordId matches a key, and writes only the
 * modified rows back, returning them. GetCount, and UpdateMimelioData after its first fill, log
 * errors and return a default value instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using Interop.Mimelio.DebtorAnalytics.Model;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtAnalyticsService
    {
        private ILog log;

        public DebtAnalyticsService()
        {
            this.log = LogManager.GetLogger(typeof(DebtAnalyticsService));
        }

        /// <summary>
        /// Returns the adapter's select scalar as an int. A DBNull result gives 0, and so does any
        /// exception after it is logged, so callers cannot tell a failure from a count of zero.
        /// </summary>
        public int GetCount()
        {
            int count = 0;
            DebtAnalyseAdapter adapter = new DebtAnalyseAdapter(ref DbConnectionManager.Connection);
            try
            {
                object obj = adapter.SelectCommand.ExecuteScalar();
                if (!Information.IsDBNull(obj))
                    count = Conversions.ToInteger(obj);
                else
                    count = 0;
            }
            catch (Exception ex)
            {
                this.log.Error(string.Format(StringTable.DebtAnalyseCountError(), ex));
                // Resets the Visual Basic runtime error state held in the Err object once the
                // exception has been logged.
                ProjectData.ClearProjectError();
            }

            return count;
        }

        public DebtorsDataSet LoadAll()
        {
            try
            {
                DebtorsDataSet obj = new DebtorsDataSet();
                DebtAnalyseAdapter adapter = new DebtAnalyseAdapter(ref DbConnectionManager.Connection);

                // UpdateCommand is assigned as the select command, so Fill runs that command's
                // text to load the rows.
                adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                adapter.DataAdapter.Fill(obj);

                return obj;
            }
            catch (Exception ex)
            {
                this.log.ErrorFormat(StringTable.DebtAnalyseLoadAllError(), ex);
                // The error is logged and rethrown, so unlike GetCount the caller sees the
                // failure.
                throw ex;
            }
        }

        public DebtorsDataSet LoadByGuid(Guid bgid)
        {
            try
            {
                DebtorsDataSet obj = new DebtorsDataSet();
                DebtAnalyseAdapter adapter = new DebtAnalyseAdapter(ref DbConnectionManager.Connection);

                // The adapter's DeleteCommand serves as the select command here; the guid is bound
                // to it under the parameter name from StringTable.LocalText649 before Fill runs.
                adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
                IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(selectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(bgid));

                adapter.DataAdapter.Fill(obj);

                return obj;
            }
            catch (Exception ex)
            {
                this.log.ErrorFormat(StringTable.DebtAnalyseLoadError(), ex);
                throw ex;
            }
        }

        /// <summary>
        /// For each dictionary key, the method takes the first row whose RecordId equals that key.
        /// It overwrites Quantity, Zip, Description and Remark from Revision, ShortDescription,
        /// MimelioPrice and MimelioUrl, and skips keys that have no matching row.
        /// </summary>
        public IEnumerable<DebtorsDataSet.DebtorsRow> UpdateMimelioData(Dictionary<Guid, DebtAnalyticData> analyticData)
        {
            DebtorsDataSet d1 = new DebtorsDataSet();
            DebtAnalyseAdapter adapter = new DebtAnalyseAdapter(ref DbConnectionManager.Connection);

            List<DebtorsDataSet.DebtorsRow> updatedRows = new List<DebtorsDataSet.DebtorsRow>();
            adapter.DataAdapter.SelectCommand = adapter.InsertCommand;

            // This fill runs outside the try block, so a load failure reaches the caller, while
            // later failures are only logged and the list gathered so far is returned.
            adapter.DataAdapter.Fill(d1);
            try
            {
                foreach (KeyValuePair<Guid, DebtAnalyticData> keyValuePair in analyticData)
                {
                    // The pair is copied into a local so that the lambda below captures this
                    // iteration's value.
                    KeyValuePair<Guid, DebtAnalyticData> dtd = keyValuePair;
                    DebtorsDataSet.DebtorsRow debtorRow = d1.Debtors.FirstOrDefault<DebtorsDataSet.DebtorsRow>(row => row.RecordId == dtd.Key);
                    if (debtorRow != null)
                    {
                        debtorRow.RecordId = dtd.Key;
                        debtorRow.Quantity = dtd.Value.Revision;
                        debtorRow.Zip = dtd.Value.ShortDescription;
                        debtorRow.Description = dtd.Value.MimelioPrice;
                        debtorRow.Remark = dtd.Value.MimelioUrl;
                    }
                }

                adapter.DataAdapter.UpdateCommand = adapter.UpdateDebtAnalyseCommand();
                // Only rows in the Modified state are copied into d2; GetChanges returns null when
                // no row changed, and in that case nothing is sent to the database.
                DebtorsDataSet d2 = (DebtorsDataSet)d1.GetChanges(DataRowState.Modified);
                if (d2 != null)
                {
                    adapter.DataAdapter.Update(d2);
                    // The returned rows belong to the copy d2, not to d1. They are added only
                    // after Update succeeds, so a failed update leaves the result empty.
                    foreach (DebtorsDataSet.DebtorsRow changedRow in d2.Debtors)
                        updatedRows.Add(changedRow);
                }
            }
            catch (Exception ex)
            {
                this.log.Error(string.Format(StringTable.MimelioUpdateError(), ex));
                ProjectData.ClearProjectError();
            }

            return updatedRows;
        }
    }
}
