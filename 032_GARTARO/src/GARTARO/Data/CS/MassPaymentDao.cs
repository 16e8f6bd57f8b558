/*
 * Loads a procedure's creditor claims for mass repayment, then records the repayments chosen for
 * them. GetClaims runs in one ReadCommitted transaction. It checks whether the debtor is a
 * builder, collects paid sums per claim and reads the claim rows. It then drops claims dated after
 * today, sets each claim's remaining amount and maps stored queue codes to queue numbers.
 * AddClaimPayments goes the other way: it maps queue numbers back to stored codes, then calls
 * InsertRepayment for each claim inside one transaction. InsertRepayment numbers a history row,
 * may create an outcome or a pair of transfer account transactions, inserts the row and links the
 * claim's previous history row to it. Every command runs on the single connection given to the
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Domain;
using OBVEVO.Data;
using GARTARO.Data.CS.MassPayment.Model;
using OBVEVO.Domain.MassPayment;
using MassRepaymentInfo = OBVEVO.Domain.MassPayment.MassRepaymentInfo;
using OBVEVO.Domain.Bank;
using OBVEVO.Common;

namespace GARTARO.Data.CS
{
	/// <summary>
	/// Представляет источник данных для осуществления операций массового погашения
	/// </summary>
	internal sealed class MassPaymentDao : IMassPaymentDAO
	{
		/// <summary>
		/// Holds the number and history id of a claim's most recent history row. The default value
		/// (0 and Guid.Empty) means the claim has no history, and InsertRepayment then skips
		/// linking.
		/// </summary>
		private struct LastRepayment
		{
			private int _number;
			private Guid _histId;

			public int Number
			{
				get
				{
					return _number;
				}
				set
				{
					_number = value;
				}
			}

			public Guid HistId
			{
				get
				{
					return _histId;
				}
				set
				{
					_histId = value;
				}
			}
		}

		/// <summary>
		/// Shared by every command and transaction in the class. Nothing here opens or closes it,
		/// so its state is the caller's responsibility.
		/// </summary>
		private readonly IDbConnection _connection;

		/// <summary>
		/// Инициализирует новый экземпляр класса MassPaymentDao
		/// </summary>
		public MassPaymentDao (IDbConnection connection)
		{
			_connection = connection;
		}

        /// <summary>
        /// Возвращает исчерпывающий список счетов в процедуре
        /// </summary>
        /// <param name="manProcId">
        /// Идентификатор процедуры
        /// </param>
        public IList<AccountGroup> GetAccountGroups (Guid manProcId){
            // Selects every column of the procedure's Account rows, ordered by account name, so
            // the resulting list comes back sorted by name.
            StringBuilder sb = new StringBuilder ();
            sb.Append ("SELECT ");
            sb.Append ("A.* ");
            sb.Append ("FROM ");
            sb.Append ("Account A ");
            sb.Append ("WHERE ");
            sb.Append ("A.manproc_id=@manproc_id ORDER BY A.account_name");

            AccountDS ds = new AccountDS ();
            // Mapping the default "Table" result name to "Account" makes Fill load the rows into
            // the typed Account table, which the loop below reads.
            IDbDataAdapter adapter = Common.CreateDataAdapter (_connection);
            adapter.TableMappings.Add ("Table", "Account");
            try{
                // The command is assigned to the adapter and also disposed by this using once Fill
                // has run.
                using (IDbCommand selectCommand = adapter.SelectCommand = _connection.CreateCommand ()){
                    adapter.SelectCommand.CommandText = sb.ToString ();
                    Common.AddParameter (adapter.SelectCommand, "@manproc_id", Common.DbValue (manProcId));

                    adapter.Fill (ds);
                }
            }catch (Exception ex){
                // Only the message of the original exception is carried into the new one.
                throw new Exception (string.Format ("Ошибка при получении списка всех учётных групп по процедуре: {0}", ex.Message));
            }

            List<AccountGroup> result = new List<AccountGroup>();
            foreach (AccountDS.AccountRow row in ds.Account){
                AccountGroup item = new AccountGroup {AccountGroupId = row.account_id, ManProcId = row.manproc_id, Name = row.account_name};
                // A stored group that is NULL or not a defined member of AccountingGroupsEnum
                // becomes -1. For example, a stored 99 yields -1, so lookups such as the own-funds
                // search in AddClaimPayments never match that group.
                if (!row.Isaccount_groupNull() && Enum.IsDefined(typeof (AccountingGroupsEnum), row.account_group)){
                    item.AccountType = (AccountingGroupsEnum)row.account_group;
                }else{ // если null или значение не определено
                    item.AccountType = unchecked((AccountingGroupsEnum)(-1));
                }
                result.Add (item);
            }
            return result;
        }

	    /// <summary>
	    /// Reads the claim rows for the procedure within the given transaction. It keeps only root,
	    /// latest-version, included, non-excluded, non-archived claims with no status, in stored
	    /// queues 1, 2, 3 and 10–15. It leaves out part-1 claims of queue 3 or 10 that have no
	    /// claim_ref_id.
	    /// </summary>
	    private IEnumerable<MassPaymentClaimInfo> GetMassPaymentClaims (Guid manProcId, IDbTransaction tr){
            StringBuilder sb = new StringBuilder();
            // The queue and part columns get the same names in both dialects (::int for Npgsql,
            // CLng otherwise), so the name-based switch below finds them either way.
            if (Common.IsNpgsqlConnection(_connection))
            {
                sb.Append("SELECT CR.queue::int, CR.part::int, CC.claim_sum, CC.claim_id, ");
            }
            else
            {
                sb.Append("SELECT CLng(CR.queue) as queue, CLng(CR.part) as part, CC.claim_sum, CC.claim_id, ");
            }
		    sb.Append ("CR.registry_id, C.bank_is_structured, C.bank_requisites, C.bank_branch_name, C.bank_name, C.bank_bik, C.bank_korrschet, C.bank_schet, ");
		    sb.Append ("CC.claim_group_id, CC.claim_ref_id, ");
		    sb.Append ("CC.claim_date,CC.date_in, C.inn, C.ogrn, C.lastname, C.firstname, C.middlename, C.type_id, CC.dont_take_in_mass_repayment, CC.commitment ");
		    sb.Append ("FROM (CreditorClaim CC ");
		    sb.Append ("INNER JOIN CreditorRegistry CR ");
		    sb.Append ("ON CR.registry_id = CC.registry_id) ");
		    sb.Append ("INNER JOIN Contact C ");
		    sb.Append ("ON CR.contact_id = C.contact_id ");
		    sb.Append ("WHERE CR.manproc_id = @manproc_id AND CC.include ");
		    sb.Append ("AND CC.exclude_date IS NULL AND CC.status IS NULL AND CC.next_id IS NULL ");
		    sb.Append ("AND CC.is_archive = false AND CC.root_id = CC.claim_id ");
		    sb.Append ("AND CR.root_id = CR.registry_id AND CR.queue IN(1,2,3,10,11,12,13,14,15) ");
            // Example: a queue-10, part-1 claim with claim_ref_id NULL is skipped. The same claim
            // with claim_ref_id set is kept, and its part is later forced to 3.
            sb.Append("AND NOT ((CR.queue = 3 OR CR.queue = 10) ");
		    sb.Append ("AND CR.part = 1 AND CC.claim_ref_id IS NULL)");

		    // Contacts whose type_id equals this constant are treated as physical persons, which
		    // changes how CreditorName is built below.
		    Guid physicalCreditorTypeId = new Guid("00000001-0000-0000-0000-000000000000");
		    List<MassPaymentClaimInfo> claims = new List<MassPaymentClaimInfo>();
		    IDataReader dr = null;
            try
            {
                using (IDbCommand selectCommand = _connection.CreateCommand())
                {
                    selectCommand.CommandText = sb.ToString();

                    selectCommand.Transaction = tr;
                    IDbDataParameter parameter = selectCommand.CreateParameter();
                    parameter.ParameterName = "@manproc_id";
                    parameter.DbType = DbType.Guid;
                    parameter.Value = manProcId;
                    selectCommand.Parameters.Add(parameter);

                    using (dr = selectCommand.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            MassPaymentClaimInfo claim = new MassPaymentClaimInfo();
                            string lastname = string.Empty;
                            string firstname = string.Empty;
                            string middlename = string.Empty;
                            Guid? claimRefId = null;
                            Guid? creditorTypeId = null;

                            BankDetailsInfo bankDetails = new BankDetailsInfo();
                            bool bankStructured = false;

                            // Columns are matched by name, so the SELECT order does not matter.
                            // NULL columns are skipped, leaving the defaults: empty names, null
                            // Guid? values, false for bankStructured and the object's own
                            // defaults.
                            for (int i = 0; i < dr.FieldCount; i++)
                            {
                                if (dr.IsDBNull(i)) continue;
                                switch (dr.GetName(i))
                                {
                                    case "queue":
                                        claim.DBClaimQueue = dr.GetInt32(i);
                                        break;
                                    case "part":
                                        claim.ClaimPart = dr.GetInt32(i);
                                        break;
                                    case "claim_sum":
                                        claim.ClaimSum = dr.GetDecimal(i);
                                        break;
                                    case "claim_id":
                                        claim.ClaimId = dr.GetGuid(i);
                                        break;
                                    case "registry_id":
                                        claim.CreditorRegistryId = dr.GetGuid(i);
                                        break;
                                    case "lastname":
                                        lastname = dr.GetString(i);
                                        break;
                                    case "firstname":
                                        firstname = dr.GetString(i);
                                        break;
                                    case "middlename":
                                        middlename = dr.GetString(i);
                                        break;
                                    case "claim_group_id":
                                        claim.ClaimGroupId = dr.GetGuid(i);
                                        break;
                                    case "claim_ref_id":
                                        claimRefId = dr.GetGuid(i);
                                        break;
                                    case "claim_date":
                                        claim.ClaimDateVal = dr.GetDateTime(i);
                                        break;
                                    case "date_in":
                                        claim.DateInVal = dr.GetDateTime(i);
                                        break;
                                    case "type_id":
                                        creditorTypeId = dr.GetGuid(i);
                                        break;
                                    case "inn":
                                        claim.INN = dr.GetString(i);
                                        break;
                                    case "ogrn":
                                        claim.OGRN = dr.GetString(i);
                                        break;
                                    case "bank_is_structured":
                                        bankStructured = dr.GetBoolean(i);
                                        break;
                                    case "bank_requisites":
                                        bankDetails.UnstructuredDetails = dr.GetString(i);
                                        break;
                                    case "bank_branch_name":
                                        bankDetails.Branch = dr.GetString(i);
                                        break;
                                    case "bank_name":
                                        bankDetails.Name = dr.GetString(i);
                                        break;
                                    case "bank_bik":
                                        bankDetails.BIK = dr.GetString(i);
                                        break;
                                    case "bank_korrschet":
                                        bankDetails.CorrespondentAccount = dr.GetString(i);
                                        break;
                                    case "bank_schet":
                                        bankDetails.PaymentAccount = dr.GetString(i);
                                        break;
                                    case "dont_take_in_mass_repayment":
                                        claim.DontTakeInMassRepayment = dr.GetBoolean(i);
                                        break;
                                    case "commitment":
                                        claim.Commitment = dr.GetString(i);
                                        break;
                                }
                            }

                            // When the contact's bank details are flagged as structured, the text
                            // is built by BankDetailsInfo.ToString from the separate bank fields.
                            // Otherwise the free-text requisites column is used as is.
                            claim.BankDetails = bankStructured ? bankDetails.ToString() : bankDetails.UnstructuredDetails;
                            claim.CreditorName = lastname;
                            // Only the last name is used for other contact types. For a physical
                            // person it becomes "last first middle", trimmed at both ends. For
                            // example, "Last", "First" and an empty middle name give "Last First".
                            claim.IsCreditorPhysical = creditorTypeId.HasValue && creditorTypeId == physicalCreditorTypeId;
                            if (claim.IsCreditorPhysical)
                            {
                                claim.CreditorName = string.Format("{0} {1} {2}", lastname, firstname, middlename).Trim();
                            }
                            // Stored queues 11 to 15 mark current claims. For example, 12 is
                            // current, while 10 and 3 are not. ApplyFilterByDate, UpdateClaimQueue
                            // and InsertRepayment all branch on this flag.
                            claim.IsCurrent = claim.DBClaimQueue >= 11 && claim.DBClaimQueue <= 15;

                            // Any claim that refers to another claim is treated as part 3 whatever
                            // its stored part. InsertRepayment uses part 3 to choose the refined
                            // numbering query.
                            if (claimRefId.HasValue)
                            {
                                claim.ClaimPart = 3;
                            }

                            claims.Add(claim);
                        }
                        dr.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                // On failure the reader is closed if still open, and the error is rethrown as a
                // DAOException with the original as inner exception.
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
                throw new DAOException("Произошла ошибка при получении списка требований", ex);
            }

		    return claims;
		}

	    /// <summary>
	    /// Keeps claims whose relevant date is today or earlier, or is missing. Current claims are
	    /// judged by claim_date, others by date_in, and time of day is ignored. Example: a
	    /// non-current claim with date_in tomorrow is dropped, while a current claim with no
	    /// claim_date is kept.
	    /// </summary>
	    private IEnumerable<MassPaymentClaimInfo> ApplyFilterByDate (IEnumerable<MassPaymentClaimInfo> claims){
	        List<MassPaymentClaimInfo> resultClaims = new List<MassPaymentClaimInfo>();
	        DateTime now = DateTime.Now.Date;
	        foreach (MassPaymentClaimInfo claim in claims){
	            if (claim.IsCurrent){
	                // && binds tighter than ||, so this reads as "has a date on or before today,
	                // or has no date at all".
	                if (claim.ClaimDateVal.HasValue && 
                        claim.ClaimDateVal.Value.Date <= now ||
                        !claim.ClaimDateVal.HasValue){
	                    resultClaims.Add (claim);
	                }
	            }
                else{
                    if (claim.DateInVal.HasValue && claim.DateInVal.Value.Date <= now ||
                        !claim.DateInVal.HasValue)
                    {
                        resultClaims.Add (claim);
                    }
	            }
	        }
	        return resultClaims;
	    }

	    /// <summary>
		/// Возвращает список всех непогашенных требований
		/// </summary>
	    public IEnumerable<MassPaymentClaimInfo> GetClaims (Guid manProcId){
	        // Order matters. The builder flag and paid sums are read first, then the claims are
	        // read, filtered, given their remaining amount and finally mapped to queue numbers,
	        // all inside one transaction.
	        IDbTransaction tr = null;
			try{
                tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
			    bool isBuilder = IsBuilder (manProcId, tr);
			    List<ClaimPaidInfo> paidClaims = GetClaimPaidAmounts (manProcId, tr).ToList();
                IEnumerable<MassPaymentClaimInfo> massPaymentClaims = this.GetMassPaymentClaims(manProcId, tr);
			    // Filtering happens before ApplyClaimPaidAmounts, so only the claims that are kept
			    // get ClaimRest computed.
			    massPaymentClaims = this.ApplyFilterByDate (massPaymentClaims);
                // расчитываем остаток по требованию
			    ApplyClaimPaidAmounts (massPaymentClaims, paidClaims);
                // учитываем особенности застройщика
			    UpdateClaimQueue (massPaymentClaims, isBuilder);
                // All data is already in memory lists, so the returned claims stay usable after
                // the commit.
                tr.Commit ();
			    return massPaymentClaims;
			}
			catch{
                if (tr != null)
                {
                    tr.Rollback ();
                }
			    throw;
			}
		}

	    /// <summary>
	    /// Применяет информацию о частичных погашениях в массовом погашении
	    /// </summary>
	    /// <param name="massPaymentClaims">
	    /// Список требований в формате массового погашения
	    /// </param>
	    /// <param name="paidClaimSums">
	    /// Список частичных погашений
	    /// </param>
	    private void ApplyClaimPaidAmounts (IEnumerable<MassPaymentClaimInfo> massPaymentClaims, IEnumerable<ClaimPaidInfo> paidClaimSums){
			// Index paid sums by claim id. ToDictionary throws if the same ClaimID appears twice
			// in the input.
			Dictionary<Guid, ClaimPaidInfo> dPaids = paidClaimSums.ToDictionary(c=>c.ClaimID, c=>c);

			foreach(MassPaymentClaimInfo claim in massPaymentClaims){
				if(dPaids.ContainsKey(claim.ClaimId)){
                    // Example: ClaimSum 1000 with 300 already paid gives ClaimRest 700. A claim
                    // with no paid row keeps ClaimRest 1000.
                    claim.ClaimRest = claim.ClaimSum - dPaids[claim.ClaimId].Sum;
				}
				else{
					claim.ClaimRest = claim.ClaimSum;
				}
			}
		}

	    /// <summary>
	    /// Учитывает особенности застройщика
	    /// </summary>
	    /// <param name="claims">
	    /// Список требований в формате массового погашения
	    /// </param>
	    /// <param name="isBuilder">
	    /// Если true, то контрагент-должник является застройщиком
	    /// </param>
		private void UpdateClaimQueue(IEnumerable<MassPaymentClaimInfo> claims, bool isBuilder){
			// Maps stored queue codes to queue numbers: 11–15 become 1–5 (13 becomes 3). For a
			// builder debtor, 10 becomes 3 and 3 becomes 4. Every other code is copied unchanged,
			// for example 2 stays 2.
			foreach(MassPaymentClaimInfo claim in claims){
				if (claim.DBClaimQueue >= 11 && claim.DBClaimQueue <= 15){
                    claim.ClaimQueue = claim.DBClaimQueue - 10;
				}
                //живые требования застройщика (третья и четвертая очередь)
				else if (claim.DBClaimQueue == 10 && isBuilder){
					claim.ClaimQueue = 3;
				}
                else if (claim.DBClaimQueue == 3 && isBuilder)
                {
                    claim.ClaimQueue = 4;
                }
                else
                {
                    claim.ClaimQueue = claim.DBClaimQueue;
                }
			}
		}

	    /// <summary>
	    /// Учитывает особенности застройщика
	    /// </summary>
	    /// <param name="claims">
	    /// Список требований в формате массового погашения
	    /// </param>
	    /// <param name="isBuilder">
	    /// Если true, то контрагент-должник является застройщиком
	    /// </param>
	    private void UpdateQueueValue(IEnumerable<MassPaymentClaimInfo> claims, bool isBuilder)
	    {
	        // Reverses UpdateClaimQueue before saving. Current claims get ClaimQueue + 10 (2
	        // becomes 12). For a builder, non-current queue 3 becomes 10 and 4 becomes 3, and any
	        // other value leaves DBClaimQueue as it was. Otherwise DBClaimQueue is set to
	        // ClaimQueue. The claims are changed in place.
	        foreach (MassPaymentClaimInfo claim in claims)
	        {
                if (claim.IsCurrent)
                {
                    claim.DBClaimQueue = claim.ClaimQueue + 10;
                }
                else if (isBuilder)
                {
                    // The else-if chain keeps the two builder rules from chaining: a queue 4
                    // mapped to 3 is not then mapped to 10.
                    if (claim.ClaimQueue == 3)
                    {
                        claim.DBClaimQueue = 10;
                    }
                    else if (claim.ClaimQueue == 4)
                    {
                        claim.DBClaimQueue = 3;
                    }
                }
                else
                {
                    claim.DBClaimQueue = claim.ClaimQueue;
                }
	        }
	    }

        /// <summary>
        /// Определяет, является ли контрагент-должник застройщиком
        /// </summary>
        public bool IsBuilder (Guid manprocId, IDbTransaction tr = null){
			// Reads the category of the debtor linked to the procedure. The transaction is
			// attached only when given, so the method also works standalone.
			string commandText = "SELECT D.category FROM Deptor D INNER JOIN ManagerProcedure MP ON MP.deptor_id = D.deptor_id WHERE MP.manproc_id = @manproc_id";
			using (IDbCommand selectCommand = _connection.CreateCommand ())
			{
				selectCommand.CommandText = commandText;
				if (tr != null)
				{
					selectCommand.Transaction = tr;
				}

				IDbDataParameter parameter = selectCommand.CreateParameter ();
				parameter.ParameterName = "@manproc_id";
				parameter.DbType = DbType.Guid;
				parameter.Value = manprocId;
				selectCommand.Parameters.Add (parameter);

				object result = selectCommand.ExecuteScalar ();
				if (result != null && result != DBNull.Value)
				{
				    // Only an exact, case-sensitive match of the category text counts. A NULL
				    // category, a missing row or any other text returns false.
				    return result.ToString() == "застройщик";
				}
			    return false;
			}
		}

        /// <summary>
        /// Возвращает список частичных гашений по требованиям в процедуре
        /// </summary>
        /// <param name="manprocID">
        /// Идентификатор процедуры
        /// </param>
        public IEnumerable<ClaimPaidInfo> GetClaimPaidAmounts (Guid manprocID, IDbTransaction tr){
            // Restricts the paid sums to stored queues 1, 2, 3 and 10–15. It leaves out part-1
            // claims of queue 3 or 4 that have no claim_ref_id.
            const string claimFilter = "CR.queue IN(1,2,3,10,11,12,13,14,15) AND NOT ((CR.queue = 3 OR CR.queue = 4) AND CR.part = 1 AND CC.claim_ref_id IS NULL)";
            return GetClaimPaidAmounts (manprocID, tr, claimFilter);
		}

        /// <summary>
        /// Возвращает список частичных гашений по требованиям в процедуре
        /// </summary>
        /// <param name="manprocID">
        /// Идентификатор процедуры
        /// </param>
        /// <param name="claimFilter">
        /// Позволяет задать фильтр по требованиям
        /// </param>
        private IEnumerable<ClaimPaidInfo> GetClaimPaidAmounts (Guid manprocID, string claimFilter = ""){
            // Convenience overload that runs without a transaction by passing null.
            return GetClaimPaidAmounts(manprocID, null, claimFilter);
        }

        /// <summary>
        /// Возвращает список частичных гашений по требованиям в процедуре
        /// </summary>
        /// <param name="manprocID">
        /// Идентификатор процедуры
        /// </param>
        /// <param name="claimFilter">
        /// Позволяет задать фильтр по требованиям
        /// </param>
        private IEnumerable<ClaimPaidInfo> GetClaimPaidAmounts(Guid manprocID, IDbTransaction tr, string claimFilter = ""){
            // A non-empty filter is wrapped as "AND … " so that it fits between the procedure
            // condition and GROUP BY. The filter is raw SQL text added to the query as it is.
            if (!string.IsNullOrEmpty(claimFilter)){
                claimFilter = string.Format("AND {0} ", claimFilter);
            }
			// Sums sum_paid over the latest-version history rows (next_id IS NULL) of each
			// included, root, latest-version claim in the procedure, grouped by claim and claim
			// group.
			string commandString = "SELECT CC.claim_id, SUM(CCH.sum_paid) as claim_sum,CC.claim_group_id FROM (CreditorClaimHistory CCH INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id) INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id WHERE CC.include AND CC.exclude_date IS NULL AND CC.is_archive = False AND CC.root_id = CC.claim_id AND CCH.next_id IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CR.manproc_id = @manproc_id " + claimFilter +
                "GROUP BY CC.claim_id, CC.claim_group_id";

			List<ClaimPaidInfo> result = new List<ClaimPaidInfo>();
			IDataReader dr = null;
			try{
				using (IDbCommand selectCommand = _connection.CreateCommand()){
					selectCommand.CommandText = commandString;
				    selectCommand.Transaction = tr;
				    IDbDataParameter parameter = selectCommand.CreateParameter();
					parameter.DbType = DbType.Guid;
					parameter.ParameterName = "@manproc_id";
					parameter.Value = manprocID;
					selectCommand.Parameters.Add(parameter);
					using (dr = selectCommand.ExecuteReader()){
						while (dr.Read()){
							ClaimPaidInfo item = new ClaimPaidInfo();
							// Columns are read by position: 0 is claim_id, 1 is the summed paid
							// amount and 2 is claim_group_id. A NULL sum is stored as zero.
							item.ClaimID = dr.GetGuid(0);
							object obj = dr.GetValue(1);
							if (!Common.IsDBNull(obj)){
								item.Sum = (decimal) obj;
							}
							else{
								item.Sum = decimal.Zero;
							}

							object claimGroupId = dr.GetValue(2);
							// ClaimGroupID is set only when the claim belongs to a group.
							// Otherwise it keeps its default.
							if (!claimGroupId.Equals(DBNull.Value))
							{
							    item.ClaimGroupID = (Guid) claimGroupId;
							}
							result.Add (item);
						}
						dr.Close ();
					}
				}
			}catch (Exception ex){
				if (dr != null && !dr.IsClosed){
					dr.Close ();
				}

				throw new DAOException ("Произошла ошибка при получении списка погашений по требованиям", ex);
			}

			return result;
		}

        /// <summary>
        /// Возвращает сумму непогашенных требований кредиторов по процедуре
        /// </summary>
        public decimal GetTotalUnpaidClaimSum (Guid manprocId){
            // Covers every stored queue code the mass-payment reads use, current queues 11–15
            // included.
            return GetClaimSum(manprocId, new []{1,2,3,10,11,12,13,14,15});
        }

        /// <summary>
        /// Получает сумму непогашенных требований кредиторов по процедуре
        /// </summary>
		private decimal GetClaimSum (Guid manprocId, IEnumerable<int> queue){
            // Adds up claim_sum for matching claims, counting ungrouped claims individually and
            // each claim group once, then subtracts the paid total. Example: ungrouped claims 100
            // and 200 plus a group read as 50 then 70 give 100 + 200 + 70 = 370, minus
            // GetPaidClaimSum.
            String queueFilter = GetQueueFilter(queue);
            if (!string.IsNullOrEmpty(queueFilter))
            {
                // Parenthesised and prefixed with AND so that it appends to the WHERE clause. With
                // no queues the filter is empty and every queue is included.
                queueFilter = string.Format("AND ({0})", queueFilter);
            }
			string commandString = "SELECT CC.claim_id, CC.claim_sum,CC.claim_group_id FROM CreditorClaim CC INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id WHERE CR.manproc_id = @manproc_id AND CC.include AND CC.exclude_date IS NULL AND CC.status IS NULL AND CC.next_id IS NULL AND CC.is_archive = false " + queueFilter;

            IDictionary<Guid, decimal> groupedClaims = new Dictionary<Guid, decimal>();

			IDataReader dr = null;
			try
			{
			    decimal result = decimal.Zero;
				using (IDbCommand selectCommand = _connection.CreateCommand()){
					selectCommand.CommandText = commandString;
					IDbDataParameter parameter = selectCommand.CreateParameter();
					parameter.ParameterName = "@manproc_id";
					parameter.DbType = DbType.Guid;
					parameter.Value = manprocId;
					selectCommand.Parameters.Add(parameter);
					using (dr = selectCommand.ExecuteReader()){
						while (dr.Read()){
						    Guid claimId = dr.GetGuid(0);
						    decimal claimSum = dr.GetDecimal(1);
						    object claimGroupId = dr.GetValue(2);
						    if (!claimGroupId.Equals(DBNull.Value))
						    {
						        Guid groupId = (Guid) claimGroupId;
						        // A group contributes the claim_sum of its last row read: later
						        // rows of the same group overwrite the stored value rather than
						        // add to it.
						        if (!groupedClaims.ContainsKey(groupId))
						        {
						            groupedClaims.Add(groupId, claimSum);
						        }
						        else
						        {
						            groupedClaims[groupId] = claimSum;
						        }
						    }
						    else
						    {
						        result += claimSum;
						    }
						}
                        // The reader is closed before the paid-sum query runs on the same
                        // connection.
                        dr.Close();
                        foreach (decimal claimSum in groupedClaims.Values)
						{
                            result += claimSum;
						}
					}
				}
				// The paid total uses the same queue filter, so both sides of the subtraction
				// cover the same queues. Neither query uses a transaction.
				return result - GetPaidClaimSum (manprocId, queue);
			}
			catch (Exception ex){
				if (dr != null && !dr.IsClosed){
					dr.Close ();
				}

				throw new DAOException ("Произошла ошибка при получении суммы непогашенных требований кредиторов", ex);
			}
		}

        /// <summary>
        /// Получает сумму погашенных требований по процедуре
        /// </summary>
		private decimal GetPaidClaimSum (Guid manprocId, IEnumerable<int> queue){
			// Sums sum_paid over the history rows that are their own root (hist_id = root_id) for
			// included, root, latest-version claims in the chosen queues.
			String queueFilter = GetQueueFilter(queue);
            if (!string.IsNullOrEmpty(queueFilter)){
                queueFilter = string.Format("AND ({0})", queueFilter);
            }
			string commandString = "SELECT SUM(CCH.sum_paid) FROM (CreditorClaimHistory CCH INNER JOIN CreditorClaim CC ON CCH.claim_id=CC.claim_id) INNER JOIN CreditorRegistry CR ON CC.registry_id=CR.registry_id WHERE CR.manproc_id=@manproc_id " + queueFilter + " AND CC.root_id=CC.claim_id AND CC.is_archive=False AND CC.status IS NULL  AND CCH.hist_id=CCH.root_id AND CC.include AND CC.exclude_date IS NULL AND CC.next_id IS NULL";

			try{
				using (IDbCommand selectCommand = _connection.CreateCommand())
				{
					selectCommand.CommandText = commandString;
					IDbDataParameter parameter = selectCommand.CreateParameter();
					parameter.ParameterName = "@manproc_id";
					parameter.DbType = DbType.Guid;
					parameter.Value = manprocId;
					selectCommand.Parameters.Add(parameter);
					object result = selectCommand.ExecuteScalar();
					// SUM over no rows returns DBNull, which is returned here as zero.
					if (!result.Equals(DBNull.Value)){
						return (decimal) result;
					}
					return decimal.Zero;
				}
			}catch (Exception ex){
				throw new DAOException ("Произошла ошибка при получении сумм погашенных требований по процедуре", ex);
			}
		}

	    /// <summary>
	    /// Регистрация массового погашения
	    /// </summary>
	    /// <param name="massRepaymentInfo">
	    /// Информация о массовом погашении
	    /// </param>
	    /// <param name="manprocId">
	    /// Идентификатор процедуры
	    /// </param>
	    public void AddClaimPayments(MassRepaymentInfo massRepaymentInfo, Guid manprocId)
	    {
	        // The own-funds account group and the manager are read before the transaction starts,
	        // so these two reads are not part of it.
	        AccountGroup receivingSelfSpendingAccount = GetAccountGroups (manprocId).FirstOrDefault (a=>a.AccountType == AccountingGroupsEnum.OwnFoundsAU);
            ManagerInfo manager = this.GetManagerInfo (manprocId);
            IDbTransaction tr = _connection.BeginTransaction(IsolationLevel.ReadCommitted);

            bool isBuilder = IsBuilder(manprocId, tr);
		    // Converts each claim's queue number back to its stored code before any row is
		    // written. This changes the caller's claim objects even if the later inserts fail.
		    UpdateQueueValue (massRepaymentInfo.Claims, isBuilder);
            try
            {
                if (receivingSelfSpendingAccount == null)
                {
                    // Thrown inside the try, so a missing own-funds group rolls back the
                    // transaction and surfaces as a DAOException.
                    throw new InvalidOperationException("Учётная группа собственных средств АУ не была найдена");
                }
                // заносим исторические данные
                foreach (MassPaymentClaimInfo claim in massRepaymentInfo.Claims)
                {
                    // Every claim is written in the same transaction, so a failure on any claim
                    // rolls back the rows already inserted for the others.
                    InsertRepayment(receivingSelfSpendingAccount.AccountGroupId, claim, manager, manprocId, massRepaymentInfo, tr);
                }
                tr.Commit();
            }
            catch (Exception ex)
            {
                if (tr != null)
                {
                    tr.Rollback();
                }
                throw new DAOException("Произошла ошибка при регистрации погашении на непогашенные требования", ex);
            }
	    }

	    /// <summary>
	    /// Returns true only when the commitment text exactly equals one of the fixed remuneration
	    /// labels. Null or empty text returns false.
	    /// </summary>
	    private static bool OutcomeTypeContains(string outcomeType)
	    {
	        if (string.IsNullOrEmpty(outcomeType))
	        {
	            return false;
	        }
	        string[] types = new[]
	                                 {
	                                     "Вознаграждение",
	                                     "Вознаграждение финансового управляющего",
                                         "Вознаграждение временного управляющего",
                                         "Вознаграждение конкурсного управляющего",
                                         "Вознаграждение внешнего управляющего",
                                         "Вознаграждение арбитражному управляющему" 
	                                 };
	        return types.Contains(outcomeType);
	    }

        private bool NeedToCreateTransferOperation(MassPaymentClaimInfo claim, string commitment)
        {
            // A transfer is needed for a current claim whose creditor name equals the manager's
            // name string, unless the commitment is one of the remuneration labels.
            return claim.IsCurrent && claim.CreditorName == commitment && !OutcomeTypeContains(claim.Commitment);
        }

        /// <summary>
        /// Обеспечивает сохранение погашения требования
        /// </summary>
        /// <param name="spendingAccountId">
        /// Идентификатор счёта с которого производится расход по погашению
        /// </param>
        /// <param name="claim">
        /// Требование которое переносится в формате массового погашения
        /// </param>
        /// <param name="manager">
        /// Управляющий по процедуре
        /// </param>
        /// <param name="manprocId">
        /// Идентификатор процедуры
        /// </param>
        /// <param name="massRepaymentInfo">
        /// Информация о массовом погашении
        /// </param>
        /// <param name="tr">
        /// Транзакция
        /// </param>
        internal Guid InsertRepayment (Guid spendingAccountId, MassPaymentClaimInfo claim, ManagerInfo manager, Guid manprocId, MassRepaymentInfo massRepaymentInfo, IDbTransaction tr){
            // The previous history row is read before the new one is inserted, so that it can be
            // linked to the new row afterwards.
            LastRepayment accountPaymentInfo = GetLastPayment(claim.ClaimId, tr);
            int numberLine = 0;
            //В отдельных случаях присваивает номер последнего регистра погашений по кредиторам, а не по текущему требованию(в списке одно требование может быть непогашенное, а другое - текущее, они будут иметь одинаковые номера)
            if (!claim.IsCurrent)
		    {
		        if (claim.DBClaimQueue == 3 || claim.DBClaimQueue == 10)
		        {
		            if (claim.ClaimPart == 3)
		            {
		                numberLine = GetAccountPaymentRefinedNumberByClaim(claim, manprocId, tr);
                    }
                    else
                    {
                        numberLine = GetAccountPaymentNumberByClaim(claim, manprocId, tr);
                    }
                }
                else
                {
                    numberLine = GetAccountPaymentNumberByClaim(claim, manprocId, tr);
                }
		    }
            else
            {
                numberLine = GetAccountPaymentNumberByClaim(claim, manprocId, tr);
            }
		    // A claim with no WillBeRepaid amount is recorded as a zero payment.
		    decimal sum = claim.WillBeRepaid.HasValue ? claim.WillBeRepaid.Value : 0.00m;
		    // Column names are bracketed in this variant. The Npgsql variant below lists the same
		    // columns without brackets.
		    string insertCommand = "INSERT INTO CreditorClaimHistory (hist_id, claim_id, number_line, [comment], date_in, date_paid, [note], [percent], sum_rest, link_to_next, sum_paid,root_id,outcome_id) VALUES (@hist_id,@claim_id,@number_line,@comment,@date_in,@date_paid,@note,@percent,@sum_rest,@link_to_next,@sum_paid,@root_id,@outcome_id)";
		    string insertPostrginersqlCommand = "INSERT INTO CreditorClaimHistory (hist_id, claim_id, number_line, comment, date_in, date_paid, note, percent, sum_rest, link_to_next, sum_paid,root_id,outcome_id) VALUES (@hist_id,@claim_id,@number_line,@comment,@date_in,@date_paid,@note,@percent,@sum_rest,@link_to_next,@sum_paid,@root_id,@outcome_id)";
		    CreditorRegistryDS ds = new CreditorRegistryDS();
            CreditorRegistryDS.CreditorClaimHistoryRow row = ds.CreditorClaimHistory.NewCreditorClaimHistoryRow();
            
            row.hist_id = Guid.NewGuid ();
            row.claim_id = claim.ClaimId;
            // Example: if the highest existing number in the chosen set is 4, the new row gets 5.
            // With no rows it gets 1.
            row.number_line = numberLine + 1;// начисляем на один больше
            row.comment = string.Empty;
            row.date_in = massRepaymentInfo.RepaymentDate;
            row.date_paid = massRepaymentInfo.RepaymentDate;
            row.note = string.Empty;
            // Share of the original claim paid now. For example, 250 of 1000 gives 0.25. A zero
            // ClaimSum gives 0 instead of dividing by zero.
            row.percent = claim.ClaimSum != decimal.Zero ? sum/claim.ClaimSum : decimal.Zero;
            // Uses the remaining amount from the claim object. Example: ClaimRest 700 with 250
            // paid gives 450.
            row.sum_rest = claim.ClaimRest - sum;
            row.link_to_next = string.Empty;
            row.sum_paid = sum;
            // Making the row its own root means GetPaidClaimSum counts it, since that query only
            // sums rows whose hist_id equals root_id.
            row.root_id = row.hist_id;
            ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(row);
            // With MassPaymentCreatingOutcomeType.None no account transaction is created and
            // outcome_id is left unset.
            if (massRepaymentInfo.CreatingOutcomeType != MassPaymentCreatingOutcomeType.None)
            {
                // The outgoing amount is negative and drawn from the selected account group. It is
                // marked confirmed only for the Confirmed creation type.
                AccountTransactionInfo outgoing = new AccountTransactionInfo {AccountId = massRepaymentInfo.SelectedAccountGroup.Id, DeptorAccountId = massRepaymentInfo.SelectedAccount?.Id, Amount = -1 * sum, Payer = claim.CreditorName, DatePaid = massRepaymentInfo.RepaymentDate, IsConfirmed = massRepaymentInfo.CreatingOutcomeType == MassPaymentCreatingOutcomeType.Confirmed, TransactionType = (short)AccountTransactionType.Outcome};

                string clean = Clean(manager);

                // Both conditions require a current claim whose creditor name equals the manager
                // name built by Clean. In that case a transfer pair replaces the plain outcome.
                if (WithoutDiscrepancy(claim, clean, spendingAccountId, tr) || NeedToCreateTransferOperation(claim, clean))
                {
                    // вначале делаем прямой перевод требования
                    Guid mergeId = Guid.NewGuid ();
                    // Both halves of the pair share one MergeId. The incoming half adds the
                    // positive amount to the own-funds group, the outgoing half removes it from
                    // the selected group, and the history row points at the outgoing half.
                    outgoing.TransactionType = (short) AccountTransactionType.Transfer;
                    outgoing.MergeId = mergeId;

                    AccountTransactionInfo incoming = new AccountTransactionInfo { AccountId = spendingAccountId, Amount = sum, Payer = claim.CreditorName, DatePaid = outgoing.DatePaid, IsConfirmed = outgoing.IsConfirmed, TransactionType = (short) AccountTransactionType.Transfer, MergeId = mergeId};

                    AddAccountTransaction(incoming, claim, tr);

                    row.outcome_id = AddAccountTransaction (outgoing, claim, tr);
                }
                else
                {
                    // обычный случай - просто делаем расход с обычным погашением
                    row.outcome_id = AddAccountTransaction (outgoing, claim, tr);
                }
            }

		    try
		    {
		        using (IDbCommand command = _connection.CreateCommand())
		        {		            
                    Guid accountPaymentId = Guid.NewGuid();
                    if (Common.IsNpgsqlConnection(_connection))
                    {
                        command.CommandText = insertPostrginersqlCommand;
                    }
                    else
                    {
                        command.CommandText = insertCommand;
                    }
                    command.Transaction = tr;
                    // Each parameter is bound to the same-named column of the typed row, so
                    // adapter.Update inserts the single added history row with these values.
                    Common.AddParameterWithSize(command, "@hist_id", DbType.Guid, 0, "hist_id");
                    Common.AddParameterWithSize(command, "@claim_id", DbType.Guid, 0, "claim_id");
                    Common.AddParameterWithSize(command, "@number_line", DbType.Int64, 0, "number_line");
                    Common.AddParameterWithSize(command, "@comment", DbType.String, 0, "comment");
                    Common.AddParameterWithSize(command, "@date_in", DbType.DateTime, 0, "date_in");
                    Common.AddParameterWithSize(command, "@date_paid", DbType.DateTime, 0, "date_paid");
                    Common.AddParameterWithSize(command, "@note", DbType.String, 0, "note");
                    Common.AddParameterWithSize(command, "@percent", DbType.Currency, 0, "percent");
                    Common.AddParameterWithSize(command, "@sum_rest", DbType.Currency, 0, "sum_rest");
                    Common.AddParameterWithSize(command, "@link_to_next", DbType.String, 0, "link_to_next");
                    Common.AddParameterWithSize(command, "@sum_paid", DbType.Currency, 0, "sum_paid");
                    Common.AddParameterWithSize(command, "@root_id", DbType.Guid, 0, "root_id");
                    Common.AddParameterWithSize(command, "@outcome_id", DbType.Guid, 0, "outcome_id");
                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add("Table", "CreditorClaimHistory");
                    adapter.InsertCommand = command;
                    adapter.Update(ds);

                    // When the claim already had history, the previous row's link_to_next is
                    // updated with the new number and date in the same transaction.
                    if (accountPaymentInfo.HistId != Guid.Empty)
                    {
                        SetLinkNextClaimRepayment(accountPaymentInfo.HistId, (int)row.number_line, row.date_paid, tr);
                    }

                    return accountPaymentId;
		        }
            }
            catch (Exception ex)
		    {
                throw new DAOException("Произошла ошибка при создании погашения", ex);
		    }
		}

        /// <summary>
        /// True only for a current claim whose creditor name matches, whose originating transaction
        /// exists, and whose transaction's account group equals sourceAccountId (the own-funds
        /// group passed in by InsertRepayment).
        /// </summary>
        private bool WithoutDiscrepancy(MassPaymentClaimInfo claim, string commitment, Guid sourceAccountId, IDbTransaction tr)
        {
            if (!claim.IsCurrent || claim.CreditorName != commitment)
            {
                return false;
            }
            Guid outcomeId = GetClaimOutcomeId(claim.ClaimId, tr);
            if (outcomeId == Guid.Empty)
            {
                return false;
            }
            Guid accountId = GetAccountIdByTransaction(outcomeId, tr);
            return sourceAccountId == accountId;
        }

        /// <summary>
        /// Получает идентификатор транзакции по которой был создан давший требование
        /// </summary>
        private Guid GetClaimOutcomeId (Guid claimId, IDbTransaction tr){
			// Returns the transaction the claim was created from, or Guid.Empty when the column is
			// NULL or the claim is not found.
			const string commandString = "SELECT transaction_id FROM CreditorClaim WHERE claim_id = @claim_id";
			try{
		        using (IDbCommand selectCommand = _connection.CreateCommand ())
		        {
		            selectCommand.CommandText = commandString;
                    Common.AddParameter(selectCommand, "@claim_id", claimId);
		            selectCommand.Transaction = tr;
		            object result = selectCommand.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        return (Guid) result;
                    }
		            return Guid.Empty;
		        }
			}
			catch (Exception ex){
				throw new Exception ("Произошла ошибка при получении идентификатора расхода из которого было создано требование", ex);
			}
		}

		/// <summary>
		/// Получает идентификатор учётной группы по идентификатору транзакции возникшиего требования
		/// </summary>
		private Guid GetAccountIdByTransaction(Guid transactionId, IDbTransaction tr){
			// Returns the account group of the given transaction, or Guid.Empty when none is
			// found.
			const string commandText = "SELECT account_id FROM AccountTransaction WHERE transaction_id = @transaction_id";

            try{
                using(IDbCommand selectCommand = _connection.CreateCommand()){
                    selectCommand.CommandText = commandText;
                    Common.AddParameter (selectCommand, "@transaction_id", transactionId);
                    selectCommand.Transaction = tr;
                    object result = selectCommand.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        return (Guid) result;
                    }
                    return Guid.Empty;
                }
			}
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении идентификатора учётной группы по идентификатору записи движения средств", ex);
			}
		}

	    /// <summary>
	    /// Returns the highest number_line among history rows of the procedure's claims with the
	    /// same stored queue and part and no claim_ref_id. With no rows, MAX returns NULL and the
	    /// method returns 0.
	    /// </summary>
	    private int GetAccountPaymentNumberByClaim(MassPaymentClaimInfo claim, Guid manprocId, IDbTransaction tr)
	    {
	        StringBuilder commandText = new StringBuilder();
	        commandText.Append("SELECT MAX(CCH.number_line) FROM (CreditorClaimHistory CCH");
	        commandText.Append(" INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id)");
	        commandText.Append(" INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id");
	        commandText.Append(" WHERE CR.manproc_id = @manproc_id AND CR.queue = @queue AND CR.part = @part");
            commandText.Append(" AND CC.claim_ref_id IS NULL");
            try
            {
                using (IDbCommand selectCommand = _connection.CreateCommand())
                {
                    selectCommand.CommandText = commandText.ToString();
                    selectCommand.Transaction = tr;
                    IDbDataParameter param = selectCommand.CreateParameter();
                    param.ParameterName = "@manproc_id";
                    param.DbType = DbType.Guid;
                    param.Value = manprocId;
                    selectCommand.Parameters.Add(param);
                    IDbDataParameter queueParam = selectCommand.CreateParameter();
                    queueParam.ParameterName = "@queue";
                    queueParam.DbType = DbType.Byte;
                    // The queue parameter is declared as a byte, so the stored code is narrowed to
                    // byte. Codes up to 15 fit without loss.
                    byte claimQueue = (byte)claim.DBClaimQueue;
                    queueParam.Value = claimQueue;
                    selectCommand.Parameters.Add(queueParam);

                    IDbDataParameter partParam = selectCommand.CreateParameter();
                    partParam.ParameterName = "@part";
                    partParam.DbType = DbType.Byte;
                    partParam.Value = claim.ClaimPart;
                    selectCommand.Parameters.Add(partParam);


                    object result = selectCommand.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        return (int)result;
                    }
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении номера последнего погашения", ex);
            }
        }

	    /// <summary>
	    /// Same as the queue-and-part numbering, but it covers claims that do have claim_ref_id and
	    /// ignores part. Referring claims of one queue therefore share a single numbering sequence.
	    /// </summary>
	    private int GetAccountPaymentRefinedNumberByClaim(MassPaymentClaimInfo claim, Guid manprocId, IDbTransaction tr)
	    {
	        StringBuilder commandText = new StringBuilder();
	        commandText.Append("SELECT MAX(CCH.number_line) FROM (CreditorClaimHistory CCH");
	        commandText.Append(" INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id)");
	        commandText.Append(" INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id");
	        commandText.Append(" WHERE CR.manproc_id = @manproc_id AND CR.queue = @queue");
            commandText.Append(" AND CC.claim_ref_id IS NOT NULL");
            try
            {
                using (IDbCommand selectCommand = _connection.CreateCommand())
                {
                    selectCommand.CommandText = commandText.ToString();
                    selectCommand.Transaction = tr;
                    IDbDataParameter param = selectCommand.CreateParameter();
                    param.ParameterName = "@manproc_id";
                    param.DbType = DbType.Guid;
                    param.Value = manprocId;
                    selectCommand.Parameters.Add(param);
                    IDbDataParameter queueParam = selectCommand.CreateParameter();
                    queueParam.ParameterName = "@queue";
                    queueParam.DbType = DbType.Byte;
                    queueParam.Value = claim.DBClaimQueue;
                    selectCommand.Parameters.Add(queueParam);

                    object result = selectCommand.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        return (int)result;
                    }
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении номера последнего погашения", ex);
            }
        }

	    /// <summary>
		/// Получает номер и идентификатор последнего погашения по требованию
		/// </summary>
		private LastRepayment GetLastPayment (Guid claimId, IDbTransaction tr){
            // Picks the claim's latest history row by date_in, newest first, with ties broken by
            // hist_id. The Npgsql text uses LIMIT 1 and the other uses TOP 1.
            const string sqlCommandString = "SELECT TOP 1 CCH.number_line, CCH.hist_id FROM CreditorClaimHistory CCH INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id WHERE CC.claim_id = @claim_id ORDER BY CCH.date_in DESC, CCH.hist_id";
            const string firebirdCommandString = "SELECT CCH.number_line, CCH.hist_id FROM CreditorClaimHistory CCH INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id WHERE CC.claim_id = @claim_id ORDER BY CCH.date_in DESC, CCH.hist_id LIMIT 1";

		    IDataReader dr = null;
			try{
				using (IDbCommand selectCommand = _connection.CreateCommand()){
                    if (Common.IsNpgsqlConnection(_connection))
                    {
                        selectCommand.CommandText = firebirdCommandString;
                    }
                    else
                    {
                        selectCommand.CommandText = sqlCommandString;  
                    }
					IDbDataParameter parameter = selectCommand.CreateParameter();
					parameter.ParameterName = "@claim_id";
					parameter.DbType = DbType.Guid;
					parameter.Value = claimId;
					selectCommand.Parameters.Add(parameter);
					selectCommand.Transaction = tr;
					using (dr = selectCommand.ExecuteReader()){
						LastRepayment result = new LastRepayment ();
						while (dr.Read()){
							object obj = dr.GetValue(0);
							result.HistId = dr.GetGuid(1);
							// A NULL number_line becomes 0. If there are no rows, the struct keeps
							// its defaults, including Guid.Empty.
							result.Number = obj != DBNull.Value ? (int) obj : 0;
						}
						dr.Close ();
						return result;
					}
				}
			}catch (Exception ex){
				if (dr != null && !dr.IsClosed){
					dr.Close ();
				}
				throw new DAOException ("Произошла ошибка при получении номера последнего погашения по идентификатору требования", ex);
			}
		}

	    /// <summary>
	    /// Фиксирует в записях истории давших требованиях ссылки на факт погашения
	    /// </summary>
	    /// <param name="claimHistoryId">
	    /// Идентификатор записи истории требования кредиторов
	    /// </param>
	    /// <param name="number">
	    /// Номер погашениия по требованию
	    /// </param>
	    /// <param name="repaymentDate">
	    /// Дата погашения
	    /// </param>
	    private void SetLinkNextClaimRepayment(Guid claimHistoryId, int number, DateTime repaymentDate, IDbTransaction tr){
			// Writes "<number> от <date>" into the earlier row, with the date in dd.MM.yyyy form
			// (for example "5 от" followed by the date). The parameter is sized to 100 characters.
			string commandString = "UPDATE CreditorClaimHistory SET link_to_next = @link_to_next WHERE hist_id = @hist_id";

			try{
				using (IDbCommand command = _connection.CreateCommand()){
					command.Transaction = tr;
					command.CommandText = commandString;
					IDbDataParameter dateLinkParameter = command.CreateParameter();
					dateLinkParameter.ParameterName = "@link_to_next";
					dateLinkParameter.DbType = DbType.String;
					dateLinkParameter.Size = 100;
					dateLinkParameter.Value = string.Format("{0} от {1}", number, repaymentDate.ToString("dd.MM.yyyy"));
					command.Parameters.Add (dateLinkParameter);
					IDbDataParameter historyIdParameter = command.CreateParameter();
					historyIdParameter.ParameterName = "@hist_id";
					historyIdParameter.DbType = DbType.Guid;
					historyIdParameter.Value = claimHistoryId;
					command.Parameters.Add(historyIdParameter);
					command.ExecuteNonQuery();
				}
			}
			catch(Exception ex){
				throw new DAOException ("Произошла ошибка при добавлении ссылки на следующее погашение в сведения о предыдущем погашении", ex);
			}
		}

        /// <summary>
        /// Метод добавляет расход на погашение
        /// </summary>
        /// <param name="accountTransaction">Расход на погашение</param>
        /// <param name="claim">Требование, на которое создается расход</param>        
        /// <param name="tr">Объект транзакции</param>
	    private Guid AddAccountTransaction(AccountTransactionInfo accountTransaction, MassPaymentClaimInfo claim, IDbTransaction tr)
	    {
            // Inserts one AccountTransaction row built from the given transaction data and the
            // claim, and returns the new transaction id.
            const string sqlCommandText = @"
INSERT INTO AccountTransaction (
  transaction_id, account_id, transaction_type, transaction_date, 
  date_created, amount, category, subcategory, 
  notes, deptor_account_id, payer, payment_date, 
  payment_basing, is_outcome_on_procedure, outcome_is_confirmed,
  cur_claim_id, merge_id, payer_inn
) VALUES (
  @transaction_id,@account_id,@transaction_type,@transaction_date,
  @date_created,@amount,@category,@subcategory,
  @notes, @deptor_account_id,@payer,@payment_date,
  @payment_basing,@is_outcome_on_procedure,@outcome_is_confirmed,
  @cur_claim_id,@merge_id, @payer_inn)";
	        AccountDS ds = new AccountDS();
            AccountDS.AccountTransactionRow row = ds.AccountTransaction.NewAccountTransactionRow();
            row.transaction_id = Guid.NewGuid();
            row.account_id = accountTransaction.AccountId;
            row.transaction_type = accountTransaction.TransactionType;
            row.transaction_date = accountTransaction.DatePaid;
            // Creation time is the local clock at the moment of insertion, while transaction and
            // payment dates come from the repayment date.
            row.date_created = DateTime.Now;
            row.amount = accountTransaction.Amount;
            row.cur_claim_id = claim.ClaimId;
            row.outcome_is_confirmed = accountTransaction.IsConfirmed;

	        string subcatg = BuildOutcomeSubcategory(claim);
	        string catg = string.Empty;
	        //Для текущих требований (11-15) тип расхода и подтип расхода заполняются одинаковыми значениями + тип расхода привязывается к назначению расхода
	        if (claim.IsCurrent){
	            catg = GetClaimCommitment (claim.ClaimId, tr);
	        }else{
                catg = subcatg;
            }
	        row.category = catg;
            row.subcategory = subcatg;
            row.notes = string.Empty;
            // Optional values are written as database NULL through the typed row's setters when
            // absent.
            if (accountTransaction.DeptorAccountId.HasValue)
            {
                row.deptor_account_id = accountTransaction.DeptorAccountId.Value;
            }
            else
            {
                row.Setdeptor_account_idNull();
            }
            // The payer is stored in the short form produced by
            // StringUtils.GetOrganizationShortName.
            row.payer = StringUtils.GetOrganizationShortName(accountTransaction.Payer);
            row.payment_date = accountTransaction.DatePaid;
            row.Setpayment_basingNull();
            row.is_outcome_on_procedure = false;
            if (accountTransaction.MergeId != Guid.Empty)
            {
                row.merge_id = accountTransaction.MergeId;
            }
            else
            {
                row.Setmerge_idNull();
            }
            // The payer INN is filled only when the claim has a non-empty INN. Otherwise the
            // column is left unset.
            if (!string.IsNullOrEmpty(claim.INN))
	        {
	            row.payer_inn = claim.INN;
	        }

	        ds.AccountTransaction.AddAccountTransactionRow (row);
	        try{
		        using (IDbCommand command = _connection.CreateCommand())
		        {
                    command.CommandText = sqlCommandText;
                    command.Transaction = tr;
                    Common.AddParameterWithSize(command, "@transaction_id", DbType.Guid, 0, "transaction_id");
                    Common.AddParameterWithSize(command, "@account_id", DbType.Guid, 0, "account_id");
                    Common.AddParameterWithSize(command, "@transaction_type", DbType.Int32, 0, "transaction_type");
                    Common.AddParameterWithSize(command, "@transaction_date", DbType.Date, 0, "transaction_date");
                    Common.AddParameterWithSize(command, "@date_created", DbType.Date, 0, "date_created");
                    Common.AddParameterWithSize(command, "@amount", DbType.Currency, 0, "amount");
                    Common.AddParameterWithSize(command, "@category", DbType.String, 0, "category");
                    Common.AddParameterWithSize(command, "@subcategory", DbType.String, 0, "subcategory");
                    Common.AddParameterWithSize(command, "@notes", DbType.String, 0, "notes");
                    Common.AddParameterWithSize(command, "@deptor_account_id", DbType.Guid, 0, "deptor_account_id");
                    Common.AddParameterWithSize(command, "@payer", DbType.String, 0, "payer");
                    Common.AddParameterWithSize(command, "@payment_date", DbType.Date, 0, "payment_date");
                    Common.AddParameterWithSize(command, "@payment_basing", DbType.String, 0, "payment_basing");
                    Common.AddParameterWithSize(command, "@is_outcome_on_procedure", DbType.Boolean, 0, "is_outcome_on_procedure");
                    Common.AddParameterWithSize(command, "@outcome_is_confirmed", DbType.Boolean, 0, "outcome_is_confirmed");
                    Common.AddParameterWithSize(command, "@cur_claim_id", DbType.Guid, 0, "cur_claim_id");
                    Common.AddParameterWithSize(command, "@merge_id", DbType.Guid, 0, "merge_id");
                    Common.AddParameterWithSize(command, "@payer_inn", DbType.String, 0, "payer_inn");

                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    adapter.TableMappings.Add("Table", "AccountTransaction");
                    adapter.InsertCommand = command;
                    adapter.Update(ds);
                    // InsertRepayment stores this id as the history row's outcome_id when the
                    // transaction is the outgoing one.
                    return row.transaction_id;
                }
            }
	        catch (Exception ex)
	        {
				throw new DAOException ("Произошла ошибка при создании расхода на погашение требования", ex);
			}
		}

	    /// <summary>
	    /// Получает назначение требования по его идентификатору
	    /// </summary>
	    private string GetClaimCommitment (Guid claimId, IDbTransaction tr){
			// Returns the claim's commitment text, or an empty string when it is NULL or the claim
			// is not found.
			string commandString = "SELECT commitment FROM CreditorClaim WHERE claim_id = @claim_id";

			try{
                using (IDbCommand selectCommmand = _connection.CreateCommand ())
                {
                    selectCommmand.CommandText = commandString;
                    Common.AddParameter (selectCommmand, "@claim_id", claimId);
                    selectCommmand.Transaction = tr;
                    object result = selectCommmand.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        return result.ToString ();
                    }
                    return string.Empty;
                }
			}catch (Exception ex){
				throw new DAOException ("Произошла ошибка при получении назначения требования по идентификатору требования", ex);
			}
		}

	    /// <summary>
		/// Заполняет строку-подтип расхода на погашение требования
		/// </summary>
        private string BuildOutcomeSubcategory(MassPaymentClaimInfo claim){
            // Ordinal words are indexed by ClaimQueue - 1, so ClaimQueue must be 1 to 5. For
            // example, queue 3 selects "третьей", and any value outside 1–5 throws
            // IndexOutOfRangeException.
            string[] monthNames = new[]{ "первой", "второй", "третьей", "четвёртой", "пятой" };
            string outgoingSub = string.Empty;
            if (claim.IsCurrent)
            {
                outgoingSub = string.Format("Погашение текущего требования {0} очереди", monthNames[claim.ClaimQueue - 1]);
            }
            else
            {
                outgoingSub= string.Format("Погашение {0} очереди реестра требований кредиторов", monthNames[claim.ClaimQueue - 1]);
            }
            return outgoingSub;
		}

	    /// <summary>
	    /// Получает информацию о управляющем по процедуре
	    /// </summary>
	    public ManagerInfo GetManagerInfo (Guid manprocId){
			// Reads the manager linked to the procedure, outside any transaction. Only the first
			// returned row is used, and indexing it throws when the procedure has no manager.
			const string strCommand = "SELECT M.lastname,M.firstname,M.middlename, M.manager_id, M.inn FROM ManagerProcedure MP INNER JOIN Manager M ON M.manager_id = MP.manager_id WHERE MP.manproc_id = @manproc_id";

			using (IDbCommand selectCommand = _connection.CreateCommand ()){
				selectCommand.CommandText = strCommand;
				IDbDataParameter parameter = selectCommand.CreateParameter ();
				parameter.ParameterName = "@manproc_id";
				parameter.DbType = DbType.Guid;
				parameter.Value = manprocId;
				selectCommand.Parameters.Add (parameter);
				ManagerDS ds = new ManagerDS ();
				IDbDataAdapter adapter = Common.CreateDataAdapter (_connection);
				adapter.TableMappings.Add ("Table", "Manager");
				adapter.SelectCommand = selectCommand;
				adapter.Fill (ds);
				return new ManagerInfo { Id = ds.Manager[0].manager_id, LastName = ds.Manager[0].lastname, FirstName = ds.Manager[0].firstname, MiddleName = ds.Manager[0].middlename, INN = ds.Manager[0].inn};
			}
		}

	    /// <summary>
	    /// Joins the manager's non-empty last, first and middle names with single spaces. For
	    /// example, "Last", "First" and "" give "Last First", and a null manager gives an empty
	    /// string. InsertRepayment compares the result with CreditorName.
	    /// </summary>
	    private string Clean(ManagerInfo manager)
	    {
            if (manager == null)
            {
                return string.Empty;
            }
            StringBuilder stringBuilder = new StringBuilder();
	        if (manager.LastName != string.Empty)
	        {
	            stringBuilder.Append(manager.LastName);
	        }
	        if (manager.FirstName != string.Empty)
	        {
	            if (stringBuilder.Length > 0)
	            {
                    stringBuilder.Append(" ");
	            }
	            stringBuilder.Append(manager.FirstName);
	        }
	        if (manager.MiddleName != string.Empty)
	        {
	            if (stringBuilder.Length > 0)
	            {
                    stringBuilder.Append(" ");
	            }
	            stringBuilder.Append(manager.MiddleName);
	        }
	        return stringBuilder.ToString();
	    }

        /// <summary>
        /// Turns a list of stored queue codes into an IN clause. For example, 1, 2, 3 gives
        /// "CR.queue IN(1,2,3)", and a null or empty list gives "".
        /// </summary>
        private string GetQueueFilter(IEnumerable<int> queue){
            if (queue == null || queue.Count() == 0)
            {
                return "";
            }
            string[] items = queue.Select(q=>q.ToString()).ToArray();
            return string.Format("CR.queue IN({0})", string.Join(",", items));
        }
        /// <summary>
        /// Same as GetQueueFilter but builds an exclusion. For example, 10, 11 gives "CR.queue NOT
        /// IN(10,11)", and a null or empty list gives "".
        /// </summary>
        private string GetExceptQueueFilter(IEnumerable<int> queue){
            if (queue == null || queue.Count() == 0)
            {
                return "";
            }
            string[] items = queue.Select(q=>q.ToString()).ToArray();
            return string.Format("CR.queue NOT IN({0})", string.Join(",", items));
        }
    }
}
