namespace DataAccess {
    public partial class AmountQueries {
        private static void ProcessClaimDeletion(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow claim, System.Data.IDbTransaction transaction) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            adapter.Transaction = transaction;
            ((global::DataSync.AdapterBase)adapter).DeleteCommand.Transaction = transaction;
            if (!claim.IsColumn37Null()) {
                adapter.MarkDeletedCommand().Transaction = adapter.Transaction;
                ((System.Data.IDataParameter)adapter.MarkDeletedCommand().Parameters["DELETED"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)claim.ProfileId);
                adapter.MarkDeletedCommand().ExecuteNonQuery();
                adapter.MarkDeletedChildCommand().Transaction = adapter.Transaction;
                ((System.Data.IDataParameter)adapter.MarkDeletedChildCommand().Parameters["DELETED"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)claim.ProfileId);
                adapter.MarkDeletedChildCommand().ExecuteNonQuery();
            }
            global::DataAccess.LedgerRepository.DeleteWithTransaction(claim.Identifier, adapter.Transaction);
            global::DataAccess.DataGateway.DeleteLinkRows(claim.Identifier, adapter.Transaction);
            ExecuteWithIdParameter(adapter, claim.Identifier);
        }
        private static void LoadClaimsAndFlagDeletions(System.Data.IDbTransaction transaction, ref bool hasDeletions) {
            hasDeletions = false;
            global::CreditorRegistry.CreditorRegistryDataSet data = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            adapter.Transaction = transaction;
            adapter.DataAdapter.SelectCommand = adapter.SelectAllClaimsCommand();
            adapter.DataAdapter.SelectCommand.Transaction = transaction;
            adapter.DataAdapter.Fill(data);
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row = rows.Current;
                    if (row.ProfileId == row.Identifier) {
                        if (!row.IsColumn47Null()) {
                            hasDeletions = true;
                        }
                        ProcessClaimDeletion(row, transaction);
                    }
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
            adapter.DeleteAllClaimsCommand().Transaction = transaction;
            adapter.DeleteAllClaimsCommand().ExecuteNonQuery();
        }
        private static void ExecuteWithIdParameter(global::App.Data2.ChildAdapter adapter, System.Guid id) {
            ((System.Data.IDataParameter)((global::DataSync.AdapterBase)adapter).DeleteCommand.Parameters["A"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)id);
            ((global::DataSync.AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
        }
        private static void DeleteAllClaimRows(System.Data.IDbTransaction transaction) {
            global::CreditorRegistry.CreditorRegistryDataSet data = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            adapter.Transaction = transaction;
            adapter.DataAdapter.SelectCommand = adapter.SelectClaimsCommand();
            adapter.DataAdapter.SelectCommand.Transaction = transaction;
            adapter.DataAdapter.Fill(data);
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row = rows.Current;
                    if (row.ProfileId == row.Identifier) {
                        ProcessClaimDeletion(row, transaction);
                    }
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
            adapter.DeleteAllClaimsCommand().Transaction = transaction;
            adapter.DeleteAllClaimsCommand().ExecuteNonQuery();
        }
        public static void DeleteBuildingClaims(System.Guid ownerId, bool balanceOnly, System.Data.IDbTransaction transaction, [System.Runtime.InteropServices.Optional] [System.Runtime.CompilerServices.DecimalConstant((byte)0, (byte)0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSum, [System.Runtime.InteropServices.Optional] [System.Runtime.CompilerServices.DecimalConstant((byte)0, (byte)0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSumRest) {
            global::CreditorRegistry.CreditorRegistryDataSet data = new global::CreditorRegistry.CreditorRegistryDataSet();
            LoadByOwner(ownerId, data, transaction);
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            adapter.Transaction = transaction;
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    row = rows.Current;
                    if (row.IsActive && row.IsOrdinalNull() && row.ProfileId == row.Identifier && !row.IsVerified) {
                        deletedBuildingClaimSum = decimal.Add(deletedBuildingClaimSum, row.Balance2);
                        deletedBuildingClaimSumRest = decimal.Add(deletedBuildingClaimSumRest, row.Total);
                    }
                    if (!balanceOnly || balanceOnly == !row.IsGroupNull()) {
                        global::DataAccess.LedgerRepository.DeleteWithTransaction(row.Identifier, transaction);
                        global::DataAccess.DataGateway.DeleteLinkRows(row.Identifier, transaction);
                    }
                    DeleteClaimLinks(adapter, row.Identifier, balanceOnly);
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
            adapter.DeleteClaimsByOwnerCommand().Transaction = adapter.Transaction;
            if (balanceOnly) {
                adapter.DeleteClaimsByOwnerCommand().CommandText += " AND BALANCE_ONLY=0";
            }
            ((System.Data.IDataParameter)adapter.DeleteClaimsByOwnerCommand().Parameters["A"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)ownerId);
            adapter.DeleteClaimsByOwnerCommand().ExecuteNonQuery();
            adapter.DeleteClaimDetailsByOwnerCommand().Transaction = adapter.Transaction;
            if (balanceOnly) {
                adapter.DeleteClaimDetailsByOwnerCommand().CommandText += " AND BALANCE_ONLY=0";
            }
            ((System.Data.IDataParameter)adapter.DeleteClaimDetailsByOwnerCommand().Parameters["A"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)ownerId);
            adapter.DeleteClaimDetailsByOwnerCommand().ExecuteNonQuery();
        }
        public static void ArchiveClaimsForPolicy(System.Guid ownerId, System.Guid partyId, ref System.Collections.Generic.List<global::DataSync.AccountDataSet.TransactionRow> removedTransactions, System.Data.IDbTransaction transaction = null) {
            global::CreditorRegistry.CreditorRegistryDataSet data = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::DataAccess.LedgerRepository.FillByGuidAndDate(ownerId, System.DateTime.Now, data, (System.Data.IDbTransaction)null);
            System.Collections.Generic.List<System.Guid> accountIds;
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> rows = default;
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 row;
            if (data.Creditors2.RowCount > 0) {
                accountIds = new System.Collections.Generic.List<System.Guid>();
                try {
                    rows = data.Creditors2.GetEnumerator();
                    while (rows.MoveNext()) {
                        row = rows.Current;
                        if (!row.IsParentIdNull()) {
                            accountIds.Add(row.ParentId2);
                            global::DataSync.AccountDataSet accounts = global::AppointmentSync.AccountRepository2.LoadByGuid(row.ParentId2, (System.Data.IDbTransaction)null);
                            if (accounts.Transactions.RowCount > 0) {
                                removedTransactions.Add(accounts.Transactions[0]);
                            }
                        }
                    }
                } finally {
                    if (rows != null) {
                        rows.Dispose();
                    }
                }
                if (accountIds.Count > 0) {
                    global::AppointmentSync.AccountRepository2.DeleteGuids((System.Collections.Generic.IEnumerable<System.Guid>)accountIds.ToArray(), (System.Data.IDbTransaction)null);
                }
            }
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.ClearActivePartiesCommand().Transaction = adapter.Transaction;
                ((System.Data.IDataParameter)adapter.ClearActivePartiesCommand().Parameters["Uuid"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)partyId);
                adapter.ClearActivePartiesCommand().ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to clearLegalCaseActivePartiesForDocOwner. ", error);
            }
        }
        public static void DeleteClaimsByIds(System.Collections.Generic.IEnumerable<System.Guid> ids, System.Data.IDbTransaction transaction = null) {
            System.Collections.Generic.IEnumerator<System.Guid> idEnumerator = default;
            try {
                try {
                    idEnumerator = ids.GetEnumerator();
                    while (idEnumerator.MoveNext()) {
                        DeleteClaim(idEnumerator.Current, transaction);
                    }
                } finally {
                    if (idEnumerator != null) {
                        idEnumerator.Dispose();
                    }
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to clearLegalCaseActivePartiesForLegalCases. ", error);
            }
        }
        public static void DeleteClaim(System.Guid id, System.Data.IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.ClearActivePartiesCommand().Transaction = adapter.Transaction;
                ((System.Data.IDataParameter)adapter.ClearActivePartiesCommand().Parameters["Uuid"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)id);
                adapter.ClearActivePartiesCommand().ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                if (transaction == null) {
                    adapter.Transaction?.Rollback();
                }
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to clearLegalCaseActivePartiesForLegalCase. ", error);
            }
        }
        public static void UpdateClaimDetails(System.Guid id, System.DateTime precondition, double notificationSum, string notificationCurrency, bool explainNotification, System.Data.IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand = adapter.UpdateClaimDetailsCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "PRECONDITION", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)precondition)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "NOTIFICATION_SUM", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)notificationSum)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "NOTIFICATION_CURRENCY", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)notificationCurrency)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "EXPLAIN_NOTIFICATION", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)explainNotification)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "A", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to UPDATE_BALANCE_REPORT_PAYMENT_EXP_INF. ", error);
            }
        }
        public static void UpdateClaimNote(System.Guid id, string notificationCurrency, System.Data.IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand = adapter.UpdateClaimNoteCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "NOTIFICATION_CURRENCY", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)notificationCurrency)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "A", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to UPDATE_PAYMENT_EXP_INF. ", error);
            }
        }
        public static void UpdateClaimParent(System.Guid id, System.Guid objectId, System.Data.IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand = adapter.UpdateClaimParentCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "OBJECT_UUID", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)objectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "A", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to UPDATE_PAYMENT_EXP_CLAIM. ", error);
            }
        }
        public static void UpdateClaimPaidDate(System.Guid id, bool hasDate, System.DateTime publicationDate, System.Data.IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.DataAdapter.UpdateCommand = adapter.UpdatePublicationDateCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                if (hasDate) {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "PUBLICATION_DATE", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)publicationDate)));
                } else {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "PUBLICATION_DATE", (object)System.DBNull.Value);
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "A", System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue((object)id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to UPDATE_PRECONDITION_PUBLICATION_DATE. ", error);
            }
        }
        private static void DeleteClaimLinks(global::App.Data2.ChildAdapter adapter, System.Guid id, bool balanceOnly) {
            adapter.DeleteClaimLinksCommand().Transaction = adapter.Transaction;
            if (balanceOnly) {
                adapter.DeleteClaimLinksCommand().CommandText += " AND BALANCE_ONLY=0";
            }
            ((System.Data.IDataParameter)adapter.DeleteClaimLinksCommand().Parameters["A"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)id);
            adapter.DeleteClaimLinksCommand().ExecuteNonQuery();
            adapter.DeleteClaimReverseLinksCommand().Transaction = adapter.Transaction;
            if (balanceOnly) {
                adapter.DeleteClaimReverseLinksCommand().CommandText += " AND BALANCE_ONLY=0";
            }
            ((System.Data.IDataParameter)adapter.DeleteClaimReverseLinksCommand().Parameters["A"]).Value = global::App.Data4.RecordHelper.ToDbValue((object)id);
            adapter.DeleteClaimReverseLinksCommand().ExecuteNonQuery();
        }
        public static void DeleteEachClaim(System.Guid ownerId, System.Data.IDbTransaction transaction) {
            System.Collections.Generic.List<System.Guid> ids = (System.Collections.Generic.List<System.Guid>)GetIds(ownerId, transaction);
            System.Data.IDbCommand command;
            System.Collections.Generic.List<System.Guid>.Enumerator idEnumerator = default;
            try {
                command = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection).DeleteClaimCommand();
                using (command) {
                    command.Transaction = transaction;
                    command.Prepare();
                    try {
                        idEnumerator = ids.GetEnumerator();
                        while (idEnumerator.MoveNext()) {
                            System.Guid id = idEnumerator.Current;
                            ((System.Data.IDbDataParameter)command.Parameters["EO_UUID"]).Value = (object)id;
                            command.ExecuteNonQuery();
                        }
                    } finally {
                        idEnumerator.Dispose();
                    }
                }
            } catch (System.Exception caught) {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(caught);
                System.Exception error = caught;
                throw new global::DataSync.DataAccessException("LogicManager.cs: Failed to REW_MOUTJ_T. ", error);
            }
        }
        private static void SetClaimEndDates(bool computeTotals, global::CreditorRegistry.CreditorRegistryDataSet data, [System.Runtime.InteropServices.Optional] [System.Runtime.CompilerServices.DateTimeConstant(0L)] System.DateTime ToDate, bool includeAll = false) {
            if (System.DateTime.Compare(ToDate, System.DateTime.MinValue) == 0) {
                ToDate = new System.DateTime(2100, 1, 1);
            }
            if (computeTotals) {
                global::DataAccess.LedgerRepository.ComputeEntryTotals(data, ToDate, System.Guid.Empty, true, includeAll);
            }
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row = rows.Current;
                    if (row.ProfileId != row.Identifier) {
                        row.SetColumn26Null();
                        row.SetColumn27Null();
                    }
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
        }
        private static void ResolveClaimReferences(global::CreditorRegistry.CreditorRegistryDataSet data) {
            System.Collections.Generic.Dictionary<System.Guid, global::CreditorRegistry.BankContactCollection.ContactRow> contacts = new System.Collections.Generic.Dictionary<System.Guid, global::CreditorRegistry.BankContactCollection.ContactRow>();
            System.Collections.Generic.Dictionary<System.Guid, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow> creditors = new System.Collections.Generic.Dictionary<System.Guid, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow>();
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row = rows.Current;
                    if (!row.IsTokenNull()) {
                        global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow creditor;
                        global::CreditorRegistry.CreditorRegistryDataSet creditorData;
                        if (row.IsColumn02Null()) {
                            creditor = null;
                            if (creditors.ContainsKey(row.CreditorId)) {
                                creditor = creditors[row.CreditorId];
                                row.ContactId = creditor.ContactId;
                            } else {
                                creditorData = new global::CreditorRegistry.CreditorRegistryDataSet();
                                DataSetLoader2.LoadDataSetInTransaction(row.CreditorId, creditorData, (System.Data.IDbTransaction)null);
                                creditor = creditorData.Creditors[0];
                                creditors.Add(row.CreditorId, creditor);
                                row.ContactId = creditor.ContactId;
                            }
                        }
                        global::CreditorRegistry.BankContactCollection.ContactRow contact = null;
                        if (contacts.ContainsKey(row.ContactId)) {
                            contact = contacts[row.ContactId];
                        } else {
                            global::CreditorRegistry.BankContactCollection contactData = global::DataAccess.AddressRepository.LoadByKey(row.ContactId, (System.Data.IDbTransaction)null, (System.Data.IDbConnection)null);
                            if (System.Linq.Enumerable.Any(contactData.Contacts)) {
                                contact = contactData.Contacts[0];
                                contacts.Add(contact.Id, contact);
                            }
                        }
                        if (contact != null) {
                            row.City3 = contact.City;
                            row.PostalCode = contact.PostalCode;
                            row.Region2 = contact.Region;
                            row.Country = contact.Country;
                        }
                    }
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
        }
        public static void RefreshClaims(global::CreditorRegistry.CreditorRegistryDataSet data) {
            UpdateClaimFlags(data, System.DateTime.MaxValue, false, (System.Data.IDbTransaction)null);
        }
        public static void UpdateClaimFlags(global::CreditorRegistry.CreditorRegistryDataSet data, System.DateTime date, bool skipLedger = false, System.Data.IDbTransaction transaction = null) {
            global::CreditorRegistry.CreditorRegistryDataSet entries = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::CreditorRegistry.CreditorRegistryDataSet ledger = new global::CreditorRegistry.CreditorRegistryDataSet();
            if (!skipLedger) {
                global::DataAccess.LedgerRepository.FillByDate(date, ledger, transaction);
            }
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> rows = default;
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row;
            bool found;
            AmountQueries.DateRangeFilter filter = default;
            try {
                rows = data.Registries.GetEnumerator();
                while (rows.MoveNext()) {
                    row = rows.Current;
                    entries.Clear();
                    found = false;
                    if (!row.IsColumn45Null()) {
                        filter = new AmountQueries.DateRangeFilter(filter);
                        filter.Id = row.SupplierId;
                        filter.ExcludeId = row.Identifier;
                        found = System.Linq.Enumerable.Any<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2>(ledger.Creditors2, new System.Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2, bool>(filter.IsOtherId));
                        if (found) {
                            row.IsApproved = true;
                            continue;
                        }
                    }
                    global::DataAccess.LedgerRepository.FillByGuidAndDate(row.Identifier, date, entries, transaction);
                    row.IsApproved = entries.Creditors2.RowCount > 0 ? true : found;
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
        }
        public static void MarkClaimsWithMatches(System.Collections.Generic.List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> claims, System.DateTime limitDate, System.Guid ownerId, global::CreditorRegistry.CreditorRegistryDataSet data) {
            AmountQueries.ClaimDateFilter dateFilter = default;
            dateFilter = new AmountQueries.ClaimDateFilter(dateFilter);
            dateFilter.Limit = limitDate;
            System.Collections.Generic.List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> matches = new System.Collections.Generic.List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2>();
            System.Collections.Generic.List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow>.Enumerator claimEnumerator = default;
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow claim;
            AmountQueries.ClaimRowFilter rowFilter = default;
            try {
                claimEnumerator = claims.GetEnumerator();
                while (claimEnumerator.MoveNext()) {
                    claim = claimEnumerator.Current;
                    rowFilter = new AmountQueries.ClaimRowFilter(rowFilter);
                    rowFilter.Limit = dateFilter;
                    matches.Clear();
                    rowFilter.Id = claim.ProfileId;
                    matches = System.Linq.Enumerable.ToList(System.Data.TypedTableBaseExtensions.Where<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2>((System.Data.TypedTableBase<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2>)data.Creditors2, new System.Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2, bool>(rowFilter.IsWithinLimit)));
                    claim.IsApproved = matches.Count > 0;
                }
            } finally {
                claimEnumerator.Dispose();
            }
        }
        public static int CountDaysInPeriod(System.DateTime startDate, System.DateTime endDate) {
            System.DateTime current = startDate;
            int days = 0;
            for (; System.DateTime.Compare(current.AddYears(1), endDate) <= 0; current = current.AddYears(1)) {
                if (current.Month > 2) {
                    days += DaysInYear(current.Year + 1);
                } else {
                    days += DaysInYear(current.Year);
                }
            }
            for (; System.DateTime.Compare(current.AddMonths(1), endDate) <= 0; current = current.AddMonths(1)) {
                days += System.DateTime.DaysInMonth(current.Year, current.Month);
            }
            if (current.Day == 1 && endDate.Day == System.DateTime.DaysInMonth(current.Year, current.Month)) {
                days += System.DateTime.DaysInMonth(current.Year, current.Month);
            } else {
                while (System.DateTime.Compare(current.AddDays(1.0), endDate.AddDays(1.0)) <= 0) {
                    days++;
                    current = current.AddDays(1.0);
                }
            }
            return days;
        }
        private static System.Collections.SortedList BuildInterestSchedule(System.DateTime dueDate, System.DateTime claimDate, global::CreditorRegistry.CreditorRegistryDataSet data, global::AmaCore.LogFileWriter log, System.Text.StringBuilder summary, bool withVat) {
            System.Collections.SortedList amountsByDate = new System.Collections.SortedList();
            System.Collections.Generic.IEnumerator<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> rows = default;
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 row;
            try {
                rows = data.Creditors2.GetEnumerator();
                while (rows.MoveNext()) {
                    row = rows.Current;
                    if (amountsByDate[row.ModifiedDate] != null) {
                        amountsByDate[row.ModifiedDate] = Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(amountsByDate[row.ModifiedDate]) + row.Amount;
                    } else {
                        amountsByDate.Add(row.ModifiedDate, row.Amount);
                    }
                }
            } finally {
                if (rows != null) {
                    rows.Dispose();
                }
            }
            string note = ". Направен 26.02.2015 поради настъпила законова промяна.<br>Процент от дължимата неустойка с ДДС.";
            if (withVat) {
                note = ", с ДДС";
            }
            System.Text.StringBuilder lines = new System.Text.StringBuilder();
            System.Collections.IList usedDates = new System.Collections.ArrayList();
            System.Collections.IEnumerator keys = default;
            System.DateTime date;
            int number;
            try {
                keys = amountsByDate.Keys.GetEnumerator();
                while (keys.MoveNext()) {
                    date = Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(keys.Current);
                    if (System.DateTime.Compare(date, dueDate) <= 0) {
                        usedDates.Add(date);
                        System.Text.StringBuilder before = lines;
                        number = usedDates.Count;
                        before.Append(number.ToString() + ".&nbsp;&nbsp;&nbsp;&nbsp;" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(amountsByDate[date]) + "% за периода ").Append(date.ToString("dd.MM.yyyy") + note + "<br>");
                    }
                    if (System.DateTime.Compare(date, claimDate) >= 0) {
                        usedDates.Add(date);
                        System.Text.StringBuilder after = lines;
                        number = usedDates.Count;
                        after.Append(number.ToString() + ".&nbsp;&nbsp;&nbsp;&nbsp;" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(amountsByDate[date]) + "% за периода ").Append(date.ToString("dd.MM.yyyy")).Append("<br>");
                    }
                }
            } finally {
                if (keys is System.IDisposable) {
                    (keys as System.IDisposable).Dispose();
                }
            }
            if (usedDates.Count > 1) {
                summary.Append("При съобразяване с изискването на чл. 7, ал. 3 ЗЗД размерът на неустойката изчислена на база 1% за месец върху лв., съобразно измененията на чл. 92 ЗЗД е както следва:<br>").Append(lines);
            } else {
                summary.Append("При съобразяване с изискването на чл. 7, ал. 3 ЗЗД размерът на неустойката изчислена на база 1% за месец върху лв., съобразно измененията на чл. 92 ЗЗД е както следва:<br>").Append(lines);
            }
            System.Collections.IEnumerator used = default;
            try {
                used = usedDates.GetEnumerator();
                while (used.MoveNext()) {
                    System.DateTime usedDate = Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(used.Current);
                    amountsByDate.Remove(usedDate);
                }
            } finally {
                if (used is System.IDisposable) {
                    (used as System.IDisposable).Dispose();
                }
            }
            amountsByDate.Add(claimDate, 0.0);
            return amountsByDate;
        }
        public static double CalculateInterest(System.DateTime dueDate, System.DateTime claimDate, decimal rate, global::CreditorRegistry.CreditorRegistryDataSet data, ref string logPath) {
            double interest = 0.0;
            global::AmaCore.LogFileWriter log = new global::AmaCore.LogFileWriter();
            System.Text.StringBuilder summary = new System.Text.StringBuilder();
            bool withVat = false;
            if (System.DateTime.Compare(dueDate, data.Registries[0].StartDate2) > 0) {
                withVat = true;
            }
            System.Collections.SortedList payments = BuildInterestSchedule(dueDate, claimDate, data, log, summary, withVat);
            global::CreditorRegistry.CreditorRegistryDataSet record = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow first = data.Registries[0];
            if (first.IsColumn45Null()) {
                FillLogged(first.ReferenceId3, record, (System.Data.IDbTransaction)null, (System.Data.IDbConnection)null);
            } else {
                record = LoadRecord(first.ReferenceId3, (System.Data.IDbTransaction)null);
            }
            System.DateTime periodStart = dueDate;
            double principal = System.Convert.ToDouble(record.Registries[0].Fee2);
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            text.Append("При посочен главница ").Append(principal + " лв. разчетът е направен на база действащия размер на дължимата законна лихва за периода от датата на падежа ").Append(dueDate.ToString("dd.MM.yyyy") + " до момента на подаване на исковата молба " + claimDate.ToString("dd.MM.yyyy") + ".<br>1.&nbsp;&nbsp;&nbsp;&nbsp;.");
            int number = 1;
            System.Collections.IEnumerator keys = default;
            try {
                keys = payments.Keys.GetEnumerator();
                while (keys.MoveNext()) {
                    System.DateTime paymentDate = Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(keys.Current);
                    System.DateTime periodEnd;
                    if (number == payments.Count) {
                        periodEnd = paymentDate;
                    } else {
                        periodEnd = paymentDate.AddDays(-1.0);
                    }
                    System.DateTime yearStart = periodStart;
                    int days;
                    if (System.DateTime.Compare(yearStart, new System.DateTime(2015, 6, 1)) < 0) {
                        days = CountDaysInPeriod(yearStart, System.DateTime.Compare(periodEnd, new System.DateTime(2015, 5, 31)) < 0 ? periodEnd : new System.DateTime(2015, 5, 31));
                        interest += principal * days * System.Convert.ToDouble(rate) / 360.0;
                        yearStart = new System.DateTime(2015, 6, 1);
                    }
                    System.DateTime yearEnd = new System.DateTime(yearStart.Year, 12, 31);
                    int nextYear;
                    while (System.DateTime.Compare(yearEnd, periodEnd) < 0) {
                        days = CountDaysInPeriod(yearStart, yearEnd);
                        interest += principal * days * System.Convert.ToDouble(rate) / DaysInYear(yearStart.Year);
                        nextYear = yearStart.Year + 1;
                        yearStart = new System.DateTime(nextYear, 1, 1);
                        yearEnd = new System.DateTime(nextYear, 12, 31);
                    }
                    days = System.DateTime.Compare(yearStart, periodEnd) <= 0 ? CountDaysInPeriod(yearStart, periodEnd) : 0;
                    if (days > 0) {
                        interest += principal * days * System.Convert.ToDouble(rate) / DaysInYear(yearStart.Year);
                    }
                    double payment = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(payments[paymentDate]);
                    principal -= payment;
                    periodStart = paymentDate;
                    if (payment != -1.0 && System.DateTime.Compare(paymentDate, claimDate) != 0) {
                        text.Append("<br>" + Microsoft.VisualBasic.CompilerServices.Conversions.ToString(number) + ".&nbsp;&nbsp;&nbsp;&nbsp;").Append(payment.ToString() + " лв. - извършено плащане на ").Append(paymentDate.ToString("dd.MM.yyyy"));
                    }
                    number++;
                }
            } finally {
                if (keys is System.IDisposable) {
                    (keys as System.IDisposable).Dispose();
                }
            }
            text.Append(" общо &asymp;<u>" + interest.ToString() + " лв.</u><br>Нова главница за плащане &asymp;");
            log.AppendLine(text.ToString());
            log.AppendLine("<br>" + summary.ToString());
            logPath = log.GetLogFilePath();
            return interest;
        }
    }
}
