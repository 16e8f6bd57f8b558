/*
 * Imports transaction records into the repository in one ReadCommitted database transaction, so
 * any exception rolls back the whole batch. Each record is routed by its Kind(). South records
 * create an order, plus a shipment, invoice and payment when unpaid with a position. West records
 * are checked by CanApply and then close or partially pay their budget order against a balance.
 * Central records are paid against an existing booking if it has room. When _writeHistory is set,
 * each write is paired with a history row whose text comes from the Describe* and Append* helpers.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using App.Resources;
using log4net;

namespace Accounting
{
	internal class RecordImporter
	{
		private readonly IDbConnection _connection;

		private readonly Guid _ownerId;

		private readonly Guid _userId;

		private readonly bool _writeHistory;

		private DataRepository _repository;

		/// <summary>
		/// MapPosition turns positions 1 to 5 into these codes 11 to 15.
		/// </summary>
		private const int PositionCode1 = 11;

		private const int PositionCode2 = 12;

		private const int PositionCode3 = 13;

		private const int PositionCode4 = 14;

		private const int PositionCode5 = 15;

		private static ILog Log = LogManager.GetLogger(typeof(RecordImporter));

		public RecordImporter(IDbConnection connection, Guid ownerId, Guid userId, bool writeHistory)
		{
			_connection = connection;
			_ownerId = ownerId;
			_userId = userId;
			_writeHistory = writeHistory;
			_repository = new DataRepository(connection);
		}

		/// <summary>
		/// On failure the transaction is rolled back if it was started, and the original exception
		/// is rethrown unchanged.
		/// </summary>
		public void ImportInTransaction(IEnumerable<Transaction2> records, ReferenceNode node)
		{
			IDbTransaction transaction = null;
			try
			{
				transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
				Import(records, node, transaction);
				transaction.Commit();
			}
			catch (Exception)
			{
				if (transaction != null)
				{
					transaction.Rollback();
				}
				throw;
			}
		}

		private void Import(IEnumerable<Transaction2> records, ReferenceNode node, IDbTransaction transaction)
		{
			// Both caches live for one Import call and are shared by all records in it. balances
			// holds each budget's balance as reduced by partial applications so far. names holds
			// full names looked up by record id.
			Dictionary<Guid, decimal> balances = new Dictionary<Guid, decimal>();
			Dictionary<Guid, string> names = new Dictionary<Guid, string>();
			using (IEnumerator<Transaction2> enumerator = records.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					Transaction2 record = enumerator.Current;
					// Records of any other kind are skipped without logging.
					switch (record.Kind())
					{
					case Region.South:
						ImportRecord(record, node, transaction);
						break;
					case Region.West:
						if (CanApply(record, transaction))
						{
							// The group is taken from the whole input, not just the records seen
							// so far, so records is enumerated again for each West record. It
							// includes the current record and those already processed.
							IEnumerable<Transaction2> group = records.Where((Transaction2 other) => other.BudgetId() == record.BudgetId());
							ApplyToGroup(record, node, group, balances, names, transaction);
						}
						break;
					case Region.Central:
						ApplyToBooking(record, node, transaction);
						break;
					}
				}
			}
		}

		private void ImportRecord(Transaction2 record, ReferenceNode node, IDbTransaction transaction)
		{
			OrderRecord order = CreateOrder(record, node);
			// CreateOrder copies CategoryId into the reviewer key. South orders clear it again
			// before insertion.
			order.SetReviewerKey(null);
			_repository.InsertMember(order, transaction);
			CustomerRecord history = null;
			if (_writeHistory)
			{
				history = CreateOrderHistory(order, node);
				_repository.InsertProfile(history, transaction);
			}
			// Paid records and records with position 0 get only the order.
			if (!record.IsPaid() && record.Position() != 0)
			{
				// Positions outside 1 to 5 make MapPosition throw, which rolls back the whole
				// import.
				int code = MapPosition(record.Position());
				// An existing shipment for this record id and code is reused. Otherwise a new one
				// is numbered one past MergeRecord's result; for example, a result of 3 gives stop
				// count 4.
				Guid? shipmentId = _repository.FindIdentifier(record.Id(), code, _ownerId, transaction);
				if (!shipmentId.HasValue)
				{
					int stopCount = _repository.MergeRecord(code, _ownerId, transaction);
					stopCount++;
					ShipmentRecord shipment = CreateShipment(record, stopCount);
					_repository.InsertLedger(shipment, transaction);
					shipmentId = shipment.OriginToken();
				}
				// The invoice sequence is one more than the owner's current count for this code.
				int sequence = NextCount(code, transaction);
				sequence++;
				InvoiceRecord invoice = CreateInvoice(record, shipmentId.Value, order.ParentKey(), sequence);
				_repository.InsertBooking(invoice, transaction);
				if (_writeHistory)
				{
					history = CreateInvoiceHistory(invoice, record.Position(), record.Source());
					_repository.InsertProfile(history, transaction);
				}
				PaymentRecord payment = CreatePayment(record, invoice.SecondaryToken(), order.ParentKey());
				_repository.UpdateAssignment(payment, transaction);
				_repository.DeleteLink(order.ParentKey(), invoice.SecondaryToken(), transaction);
			}
		}

		/// <summary>
		/// Applies a West record against its budget balance. An exact match that is the only record
		/// for the budget closes it. Otherwise the record is applied partially while the cached
		/// balance still covers the group records not yet processed. Anything else is logged and skipped.
		/// </summary>
		private void ApplyToGroup(Transaction2 record, ReferenceNode node, IEnumerable<Transaction2> group, Dictionary<Guid, decimal> balances, Dictionary<Guid, string> names, IDbTransaction transaction)
		{
			decimal total = group.Sum((Transaction2 item) => item.Amount());
			// Sums the current record and every group record after it in input order. Records
			// before it are excluded because they have already been taken from the cached balance.
			decimal remaining = group.SkipWhile((Transaction2 item) => !item.Equals(record)).Sum((Transaction2 item) => item.Amount());
			int count = group.Count((Transaction2 item) => item.BudgetId() == record.BudgetId());
			decimal? balance = null;
			// Only non-null balances are cached. A budget whose balance reads as null is queried
			// again for each of its records.
			if (balances.ContainsKey(record.BudgetId()))
			{
				balance = balances[record.BudgetId()];
			}
			else
			{
				balance = _repository.GetAbsoluteBalance(record.BudgetId(), transaction);
				if (balance.HasValue)
				{
					balances.Add(record.BudgetId(), balance.Value);
				}
			}
			// Only a balance exactly equal to the group total, with a single record in the group,
			// closes the budget.
			if (balance.HasValue && balance.Value == total && count == 1)
			{
				CloseRecord(record, node, names, transaction);
			}
			else if (balance.HasValue && balance >= remaining)
			{
				ApplyPartial(record, node, names, transaction);
				// The cache is reduced only here. The repository balance itself is changed by
				// ApplyPartial.
				balances[record.BudgetId()] -= record.Amount();
			}
			else
			{
				LogRejected(record, StringTable.CWp());
			}
		}

		/// <summary>
		/// Rules that are checked in order, with the first failure logged and returned as false.
		/// The budget id is required. With a category id, the booking must exist. Its linked token,
		/// if set, must equal the budget id. The budget may list at most one id, and that id must
		/// be among the booking's related ids. Without a category id, the budget must list no ids.
		/// </summary>
		private bool CanApply(Transaction2 record, IDbTransaction transaction)
		{
			if (record.BudgetId() == Guid.Empty)
			{
				LogRejected(record, StringTable.CWQ());
				return false;
			}
			InvoiceRecord booking = null;
			if (record.CategoryId() != Guid.Empty)
			{
				booking = _repository.FindBooking(record.CategoryId(), transaction);
				if (booking == null)
				{
					LogRejected(record, StringTable.CWq());
					return false;
				}
				if (booking != null && booking.LinkedToken().HasValue && booking.LinkedToken() != record.BudgetId())
				{
					LogRejected(record, StringTable.CWR());
					return false;
				}
				IEnumerable<Guid> relatedIds = _repository.ListRelatedIds(booking.SecondaryToken(), transaction);
				IEnumerable<Guid> ids = null;
				ids = _repository.ListIds(record.BudgetId(), transaction);
				if (ids.Count() > 1)
				{
					LogRejected(record, StringTable.CWr());
					return false;
				}
				foreach (Guid id in ids)
				{
					if (!relatedIds.Contains(id))
					{
						LogRejected(record, StringTable.CWS());
						return false;
					}
				}
			}
			else if (_repository.ListIds(record.BudgetId(), transaction).Any())
			{
				LogRejected(record, StringTable.CWs());
				return false;
			}
			return true;
		}

		/// <summary>
		/// Writes one warning that combines payee, due date, amount, budget id and the given
		/// reason.
		/// </summary>
		private void LogRejected(Transaction2 record, string reason)
		{
			StringBuilder builder = new StringBuilder();
			builder.AppendFormat(StringTable.CWT(), record.Payee());
			builder.AppendFormat(StringTable.CWt(), record.DueDate());
			builder.AppendFormat(StringTable.CWU(), record.Amount());
			builder.AppendFormat(StringTable.CWu(), record.BudgetId());
			builder.AppendFormat(StringTable.CWV(), reason);
			Log.Warn(builder.ToString());
		}

		/// <summary>
		/// Rewrites the budget order as closed from this record, with the amount negated, so a
		/// record of 100 stores -100. It then trims the booking's later entries and sets the date
		/// on the budget's single id.
		/// </summary>
		private void CloseRecord(Transaction2 record, ReferenceNode node, Dictionary<Guid, string> names, IDbTransaction transaction)
		{
			OrderRecord previous = null;
			if (_writeHistory)
			{
				// The previous state is read before the update, and only when history is on, so
				// that the change text can compare old and new values.
				previous = _repository.FindMember(record.BudgetId(), transaction);
			}
			OrderRecord order = new OrderRecord();
			order.SetParentKey(record.BudgetId());
			order.SetApprovedAt(record.DueDate().Date);
			order.SetClosedAt(record.PostedDate().Date);
			order.SetNotes(record.Payee());
			order.SetSummary(record.Reference());
			order.SetCreatedAt(record.PostedDate());
			order.SetModifiedAt(DateTime.Now);
			order.SetIsActive(true);
			order.SetIsArchived(true);
			order.SetAmount(decimal.MinusOne * record.Amount());
			_repository.UpdateMember(order, transaction);
			if (_writeHistory && previous != null && HasChanges(previous, order))
			{
				CustomerRecord history = CreateOrderChangeHistory(order, node);
				history.SetEmail(DescribeOrderChanges(previous, order, node));
				_repository.InsertProfile(history, transaction);
			}
			InvoiceRecord booking = null;
			// DeleteSince is the left operand, so it runs whether or not history is on. Only its
			// true result together with history leads to the invoice change entry.
			if (_repository.DeleteSince(record.CategoryId(), order.ParentKey(), record.DueDate().Date, transaction) && _writeHistory)
			{
				booking = _repository.FindBooking(record.CategoryId(), transaction);
				// The comparison copy keeps the booking's total, number and currency, so only the
				// issue date can differ from the stored booking.
				InvoiceRecord changed = new InvoiceRecord();
				changed.SetTotal(booking.Total());
				changed.SetNumber(booking.Number());
				changed.SetCurrency(booking.Currency());
				changed.SetIssuedAt(record.DueDate().Date);
				string source = record.Source();
				// A missing source falls back to the record's full name, fetched once per record
				// id and then served from names.
				if (string.IsNullOrEmpty(source) && record.Id() != Guid.Empty)
				{
					if (names.ContainsKey(record.Id()))
					{
						source = names[record.Id()];
					}
					else
					{
						source = _repository.GetFullName(record.Id(), transaction);
						names.Add(record.Id(), source);
					}
				}
				if (HasInvoiceChanges(booking, changed))
				{
					CustomerRecord history = CreateInvoiceChangeHistory(changed);
					history.SetEmail(DescribeInvoiceChanges(booking, changed, source));
					_repository.InsertProfile(history, transaction);
				}
			}
			// The date is updated only when the budget lists exactly one id.
			IEnumerable<Guid> ids = _repository.ListIds(record.BudgetId(), transaction);
			if (ids.Count() == 1)
			{
				DataRepository repository = _repository;
				Guid id = ids.First();
				DateTime date = record.DueDate().Date;
				repository.UpdateDate(id, date, transaction);
			}
		}

		/// <summary>
		/// Inserts a new order for the record and adds its amount to the budget order's balance.
		/// When the budget order has a reviewer key and a single assignment, that assignment is
		/// rebalanced as well.
		/// </summary>
		private void ApplyPartial(Transaction2 record, ReferenceNode node, Dictionary<Guid, string> names, IDbTransaction transaction)
		{
			string text = record.Source();
			if (string.IsNullOrEmpty(text) && record.Id() != Guid.Empty)
			{
				if (names.ContainsKey(record.Id()))
				{
					text = names[record.Id()];
				}
				else
				{
					text = _repository.GetFullName(record.Id(), transaction);
					names.Add(record.Id(), text);
				}
			}
			OrderRecord order = CreateOrder(record, node);
			_repository.InsertMember(order, transaction);
			if (_writeHistory)
			{
				CustomerRecord history = CreateOrderHistory(order, node);
				_repository.InsertProfile(history, transaction);
			}
			OrderRecord existing = _repository.FindMember(record.BudgetId(), transaction);
			// A copy is updated so that existing keeps the old amount for the change text. For
			// example, an existing -100 and a record of 30 give -70.
			OrderRecord updated = existing.Copy();
			updated.SetAmount(updated.Amount() + record.Amount());
			_repository.UpdateBalance(updated.Amount(), updated.ParentKey(), transaction);
			if (_writeHistory)
			{
				CustomerRecord changeHistory = CreateOrderChangeHistory(updated, node);
				StringBuilder builder = new StringBuilder();
				AppendPhase(builder, updated.Detail(), node);
				AppendAmountChange(builder, existing.Amount(), updated.Amount());
				changeHistory.SetEmail(builder.ToString());
				_repository.InsertProfile(changeHistory, transaction);
			}
			// Without a reviewer key on the budget order, no assignment is touched.
			if (!existing.ReviewerKey().HasValue)
			{
				return;
			}
			IEnumerable<PaymentRecord> assignments = _repository.ListAssignments(existing.ParentKey(), transaction);
			// With exactly one assignment, a payment for this record is written against the same
			// payer and refunded value. Then gross drops by the amount, and refunded rises by the
			// new gross. Example: gross 100, refunded 0 and amount 30 become gross 70 and refunded
			// 70.
			if (assignments.Count() == 1)
			{
				PaymentRecord assignment = assignments.First();
				PaymentRecord payment = CreatePayment(record, assignment.PayerToken(), order.ParentKey());
				payment.SetRefunded(assignment.Refunded());
				_repository.UpdateAssignment(payment, transaction);
				assignment.SetGrossAmount(assignment.GrossAmount() - record.Amount());
				assignment.SetRefunded(assignment.Refunded() + assignment.GrossAmount());
				_repository.UpdateAmounts(assignment.GrossAmount(), assignment.Refunded(), assignment.PaymentToken(), transaction);
				_repository.DeleteRecord(assignment.PayerToken(), transaction);
			}
		}

		/// <summary>
		/// The booking is accepted when total minus the amount already paid minus this amount is
		/// not negative. Total 100 with 60 paid accepts 40 but rejects 41.
		/// </summary>
		private void ApplyToBooking(Transaction2 record, ReferenceNode node, IDbTransaction transaction)
		{
			InvoiceRecord booking = _repository.FindBooking(record.CategoryId(), transaction);
			decimal paid = _repository.GetTotal(record.CategoryId(), transaction);
			if (booking.Total() - paid - record.Amount() >= decimal.Zero)
			{
				OrderRecord order = CreateOrder(record, node);
				_repository.InsertMember(order, transaction);
				PaymentRecord payment = CreatePayment(record, booking.SecondaryToken(), order.ParentKey());
				_repository.UpdateAssignment(payment, transaction);
				if (_writeHistory)
				{
					CustomerRecord history = CreateOrderHistory(order, node);
					_repository.InsertProfile(history, transaction);
				}
			}
			else
			{
				LogRejected(record, StringTable.CWv());
			}
		}

		/// <summary>
		/// Narrows to short and uses the short overload, which holds the actual mapping.
		/// </summary>
		private short MapPosition(int position)
		{
			short code = (short)position;
			return MapPosition(code);
		}

		/// <summary>
		/// Any position other than 1 to 5 throws, with a message built from the position.
		/// </summary>
		private short MapPosition(short position)
		{
			switch (position)
			{
			case 1:
				return PositionCode1;
			case 2:
				return PositionCode2;
			case 3:
				return PositionCode3;
			case 4:
				return PositionCode4;
			case 5:
				return PositionCode5;
			default:
				throw new ArgumentException(string.Format(StringTable.CWW(), position));
			}
		}

		/// <summary>
		/// Builds a new order with a fresh ParentKey on each call. Paid records keep a positive
		/// amount and Phase.Start. Unpaid ones are negated and get Phase.Finish.
		/// </summary>
		private OrderRecord CreateOrder(Transaction2 record, ReferenceNode node)
		{
			OrderRecord order = new OrderRecord();
			order.SetKey(node.ParentId());
			order.SetOptionalKey(node.Id());
			decimal amount = record.Amount();
			order.SetAmount(record.IsPaid() ? amount : (decimal.MinusOne * amount));
			order.SetTitle(record.Tag());
			order.SetDescription(record.Label());
			order.SetParentKey(Guid.NewGuid());
			order.SetDetail(record.IsPaid() ? Phase.Start : Phase.Finish);
			order.SetCreatedAt(record.PostedDate());
			order.SetModifiedAt(DateTime.Now);
			order.SetApprovedAt(record.DueDate());
			order.SetReference(record.Owner());
			order.SetIsActive(true);
			order.SetIsArchived(true);
			order.SetAssignedKey(_userId);
			order.SetNotes(record.Payee());
			order.SetSummary(record.Reference());
			order.SetIsFinal(record.IsCleared());
			order.SetRegion(record.Source());
			order.SetClosedAt(record.PostedDate().Date);
			order.SetReviewerKey(record.CategoryId());
			order.SetCountry(record.Destination());
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(record.Currency());
			// City holds the memo alone when the currency text is empty. Otherwise it holds the
			// currency followed by the memo, formatted with CWw.
			if (stringBuilder.Length > 0)
			{
				stringBuilder.AppendFormat(StringTable.CWw(), record.Memo());
			}
			else
			{
				stringBuilder.Append(record.Memo());
			}
			order.SetCity(stringBuilder.ToString());
			return order;
		}

		/// <summary>
		/// The shipment's destination token is the same new Guid as its origin token, and its
		/// carrier is the importing owner.
		/// </summary>
		private ShipmentRecord CreateShipment(Transaction2 record, int stopCount)
		{
			ShipmentRecord shipment = new ShipmentRecord();
			shipment.SetOriginToken(Guid.NewGuid());
			shipment.SetShipmentToken(record.Id());
			shipment.SetPackages(MapPosition(record.Position()));
			shipment.SetPriority(0);
			shipment.SetDestinationToken(shipment.OriginToken());
			shipment.SetCarrierToken(_ownerId);
			shipment.SetDispatchedAt(record.DueDate().Date);
			shipment.SetTrackingCode(record.Currency());
			shipment.SetStopCount(stopCount);
			return shipment;
		}

		/// <summary>
		/// The batch token repeats the new secondary token. The currency field holds the due date
		/// text together with the record label.
		/// </summary>
		private InvoiceRecord CreateInvoice(Transaction2 record, Guid token, Guid? linkedToken, int sequence)
		{
			InvoiceRecord invoice = new InvoiceRecord();
			invoice.SetToken(token);
			invoice.SetSecondaryToken(Guid.NewGuid());
			invoice.SetIssuedAt(record.DueDate().Date);
			invoice.SetTotal(record.Amount());
			invoice.SetDueAt(record.DueDate().Date);
			invoice.SetIsPaid(true);
			invoice.SetBatchToken(invoice.SecondaryToken());
			invoice.SetNumber(record.Tag());
			invoice.SetCurrency(string.Format(StringTable.CWX(), record.DueDate().ToString(StringTable.ci()), record.Label()));
			invoice.SetSequence(sequence);
			invoice.SetLinkedToken(linkedToken);
			invoice.SetOverrideToken(_userId);
			return invoice;
		}

		/// <summary>
		/// The receipt token repeats the new payment token. Every payment starts with nothing
		/// refunded and one attempt.
		/// </summary>
		private PaymentRecord CreatePayment(Transaction2 record, Guid payerToken, Guid? chainToken)
		{
			PaymentRecord payment = new PaymentRecord();
			payment.SetPaymentToken(Guid.NewGuid());
			payment.SetPayerToken(payerToken);
			payment.SetPaidAt(record.DueDate().Date);
			payment.SetSettledAt(record.DueDate().Date);
			payment.SetGateway(null);
			decimal num = record.Amount();
			payment.SetGrossAmount(num);
			payment.SetAuthCode(null);
			payment.SetRefunded(decimal.Zero);
			payment.SetChannel(null);
			payment.SetReceiptToken(payment.PaymentToken());
			payment.SetChainToken(chainToken);
			payment.SetAttempts(1);
			return payment;
		}

		/// <summary>
		/// The title depends on the order phase, and the body is the DescribeOrder text.
		/// </summary>
		private CustomerRecord CreateOrderHistory(OrderRecord order, ReferenceNode node)
		{
			CustomerRecord history = new CustomerRecord();
			history.SetCustomerToken(Guid.NewGuid());
			history.SetJoinedAt(DateTime.Now);
			if (order.Detail() == Phase.Start)
			{
				history.SetFullName(StringTable.CWx());
			}
			else
			{
				history.SetFullName(StringTable.CWY());
			}
			history.SetReferrerToken(_userId);
			history.SetManagerToken(_ownerId);
			history.SetPhone(StringTable.aVy());
			history.SetAccountToken(order.ParentKey());
			history.SetSegment(StringTable.tM());
			history.SetEmail(DescribeOrder(order, node));
			return history;
		}

		/// <summary>
		/// Shows the amount without its sign. Node owner kinds other than Draft, Pending and Active
		/// add no text.
		/// </summary>
		private string DescribeOrder(OrderRecord order, ReferenceNode node)
		{
			StringBuilder stringBuilder = new StringBuilder();
			if (order.Detail() == Phase.Start)
			{
				stringBuilder.Append(StringTable.CWy());
			}
			else
			{
				stringBuilder.Append(StringTable.CWZ());
			}
			if (node.Owner() == ItemKind.Draft)
			{
				stringBuilder.Append(StringTable.BBV());
			}
			else if (node.Owner() == ItemKind.Pending)
			{
				stringBuilder.Append(StringTable.BBw());
			}
			else if (node.Owner() == ItemKind.Active)
			{
				stringBuilder.Append(StringTable.BBW());
			}
			stringBuilder.AppendFormat(StringTable.CWU(), Math.Abs(order.Amount()));
			stringBuilder.AppendFormat(StringTable.CWz(), order.Notes());
			stringBuilder.AppendFormat(StringTable.CwA(), order.Summary());
			stringBuilder.AppendFormat(StringTable.Cwa(), order.Title());
			stringBuilder.AppendFormat(StringTable.CwB(), order.ApprovedAt().ToString(StringTable.ci()));
			stringBuilder.AppendFormat(StringTable.Cwb(), order.Region());
			stringBuilder.AppendFormat(StringTable.CwC(), order.City());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Amounts are compared by absolute value, so 100 against -100 counts as no change. Strings
		/// are compared by value.
		/// </summary>
		private bool HasChanges(OrderRecord previous, OrderRecord current)
		{
			if (Math.Abs(previous.Amount()) != Math.Abs(current.Amount()))
			{
				return true;
			}
			if (previous.ClosedAt() != current.ClosedAt())
			{
				return true;
			}
			if (previous.Notes() != current.Notes())
			{
				return true;
			}
			if (previous.Summary() != current.Summary())
			{
				return true;
			}
			if (previous.ApprovedAt() != current.ApprovedAt())
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Same header as CreateOrderHistory, but without the body; callers set it with their own
		/// change text.
		/// </summary>
		private CustomerRecord CreateOrderChangeHistory(OrderRecord order, ReferenceNode node)
		{
			CustomerRecord history = new CustomerRecord();
			history.SetCustomerToken(Guid.NewGuid());
			history.SetJoinedAt(DateTime.Now);
			if (order.Detail() == Phase.Start)
			{
				history.SetFullName(StringTable.Cwc());
			}
			else
			{
				history.SetFullName(StringTable.CwD());
			}
			history.SetReferrerToken(_userId);
			history.SetManagerToken(_ownerId);
			history.SetPhone(StringTable.aVy());
			history.SetAccountToken(order.ParentKey());
			history.SetSegment(StringTable.tM());
			return history;
		}

		/// <summary>
		/// The phase text is always written. Each other field is appended only when it differs.
		/// </summary>
		private string DescribeOrderChanges(OrderRecord previous, OrderRecord current, ReferenceNode node)
		{
			StringBuilder stringBuilder = new StringBuilder();
			AppendPhase(stringBuilder, current.Detail(), node);
			AppendAmountChange(stringBuilder, previous.Amount(), current.Amount());
			AppendClosedAtChange(stringBuilder, previous.ClosedAt(), current.ClosedAt());
			AppendNotesChange(stringBuilder, previous.Notes(), current.Notes());
			AppendSummaryChange(stringBuilder, previous.Summary(), current.Summary());
			AppendApprovedAtChange(stringBuilder, previous.ApprovedAt(), current.ApprovedAt());
			return stringBuilder.ToString();
		}

		private void AppendPhase(StringBuilder builder, Phase phase, ReferenceNode node)
		{
			if (phase == Phase.Start)
			{
				builder.Append(StringTable.CWy());
			}
			else
			{
				builder.Append(StringTable.CWZ());
			}
			if (node.Owner() == ItemKind.Draft)
			{
				builder.Append(StringTable.BBV());
			}
			else if (node.Owner() == ItemKind.Pending)
			{
				builder.Append(StringTable.BBw());
			}
			else if (node.Owner() == ItemKind.Active)
			{
				builder.Append(StringTable.BBW());
			}
		}

		private void AppendAmountChange(StringBuilder builder, decimal oldValue, decimal newValue)
		{
			if (Math.Abs(oldValue) != Math.Abs(newValue))
			{
				builder.AppendFormat(StringTable.Cwd(), oldValue, newValue);
			}
		}

		/// <summary>
		/// A DateTime.MinValue on either side is shown with the CwE text instead of a date.
		/// </summary>
		private void AppendClosedAtChange(StringBuilder builder, DateTime oldValue, DateTime newValue)
		{
			if (oldValue != newValue)
			{
				string text = StringTable.CwE();
				string text2 = StringTable.CwE();
				if (oldValue != DateTime.MinValue)
				{
					text = oldValue.ToString(StringTable.ci());
				}
				if (newValue != DateTime.MinValue)
				{
					text2 = newValue.ToString(StringTable.ci());
				}
				builder.AppendFormat(StringTable.Cwe(), text, text2);
			}
		}

		private void AppendNotesChange(StringBuilder builder, string oldValue, string newValue)
		{
			if (oldValue != newValue)
			{
				builder.AppendFormat(StringTable.CwF(), oldValue, newValue);
			}
		}

		private void AppendSummaryChange(StringBuilder builder, string oldValue, string newValue)
		{
			if (oldValue != newValue)
			{
				builder.AppendFormat(StringTable.Cwf(), oldValue, newValue);
			}
		}

		/// <summary>
		/// Same MinValue handling as the closed-date change, written with the CwG format.
		/// </summary>
		private void AppendApprovedAtChange(StringBuilder builder, DateTime oldValue, DateTime newValue)
		{
			if (oldValue != newValue)
			{
				string text = StringTable.CwE();
				string text2 = StringTable.CwE();
				if (oldValue != DateTime.MinValue)
				{
					text = oldValue.ToString(StringTable.ci());
				}
				if (newValue != DateTime.MinValue)
				{
					text2 = newValue.ToString(StringTable.ci());
				}
				builder.AppendFormat(StringTable.CwG(), text, text2);
			}
		}

		/// <summary>
		/// The title includes the position number, and the body is the DescribeInvoice text for the
		/// given source.
		/// </summary>
		private CustomerRecord CreateInvoiceHistory(InvoiceRecord invoice, int position, string source)
		{
			CustomerRecord history = new CustomerRecord();
			history.SetCustomerToken(Guid.NewGuid());
			history.SetJoinedAt(DateTime.Now);
			history.SetFullName(string.Format(StringTable.Cwg(), position));
			history.SetReferrerToken(_userId);
			history.SetManagerToken(_ownerId);
			history.SetPhone(StringTable.avD());
			history.SetAccountToken(invoice.SecondaryToken());
			history.SetSegment(StringTable.tL());
			history.SetEmail(DescribeInvoice(invoice, source));
			return history;
		}

		private string DescribeInvoice(InvoiceRecord invoice, string source)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendFormat(StringTable.CwH(), source);
			stringBuilder.AppendFormat(StringTable.Cwh(), invoice.IssuedAt().ToString(StringTable.ci()));
			stringBuilder.AppendFormat(StringTable.CwI(), invoice.Total());
			stringBuilder.AppendFormat(StringTable.Cbu(), invoice.Number());
			stringBuilder.AppendFormat(StringTable.Bzk(), invoice.Currency());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// The previous issue date is cut to its date part but the current one is not. The callers'
		/// copies carry a date-only value, so equal days compare equal.
		/// </summary>
		private bool HasInvoiceChanges(InvoiceRecord previous, InvoiceRecord current)
		{
			if (previous.IssuedAt().Date != current.IssuedAt())
			{
				return true;
			}
			if (previous.Total() != current.Total())
			{
				return true;
			}
			if (previous.Number() != current.Number())
			{
				return true;
			}
			if (previous.Currency() != current.Currency())
			{
				return true;
			}
			return false;
		}

		private CustomerRecord CreateInvoiceChangeHistory(InvoiceRecord invoice)
		{
			CustomerRecord history = new CustomerRecord();
			history.SetCustomerToken(Guid.NewGuid());
			history.SetJoinedAt(DateTime.Now);
			history.SetFullName(StringTable.Cwi());
			history.SetReferrerToken(_userId);
			history.SetManagerToken(_ownerId);
			history.SetPhone(StringTable.avD());
			history.SetAccountToken(invoice.SecondaryToken());
			history.SetSegment(StringTable.tL());
			return history;
		}

		/// <summary>
		/// The source line is always written. Each other field is appended only when it differs.
		/// </summary>
		private string DescribeInvoiceChanges(InvoiceRecord previous, InvoiceRecord current, string source)
		{
			StringBuilder stringBuilder = new StringBuilder();
			AppendSource(stringBuilder, source);
			AppendIssuedAtChange(stringBuilder, previous.IssuedAt(), current.IssuedAt());
			AppendTotalChange(stringBuilder, previous.Total(), current.Total());
			AppendNumberChange(stringBuilder, previous.Number(), current.Number());
			AppendCurrencyChange(stringBuilder, previous.Currency(), current.Currency());
			return stringBuilder.ToString();
		}

		private void AppendSource(StringBuilder builder, string source)
		{
			builder.AppendFormat(StringTable.CwH(), source);
		}

		/// <summary>
		/// Compares only the date parts, so a difference in time of day adds nothing.
		/// </summary>
		private void AppendIssuedAtChange(StringBuilder builder, DateTime oldValue, DateTime newValue)
		{
			if (oldValue.Date != newValue.Date)
			{
				builder.AppendFormat(StringTable.CwJ(), oldValue, newValue);
			}
		}

		private void AppendTotalChange(StringBuilder builder, decimal oldValue, decimal newValue)
		{
			if (oldValue != newValue)
			{
				builder.AppendFormat(StringTable.Cwj(), oldValue, newValue);
			}
		}

		private void AppendNumberChange(StringBuilder builder, string oldValue, string newValue)
		{
			if (oldValue != newValue)
			{
				builder.AppendFormat(StringTable.CwK(), oldValue, newValue);
			}
		}

		private void AppendCurrencyChange(StringBuilder builder, string oldValue, string newValue)
		{
			if (oldValue != newValue)
			{
				builder.AppendFormat(StringTable.Cwk(), oldValue, newValue);
			}
		}

		/// <summary>
		/// Returns the repository count for this owner and code. The caller adds one to get the
		/// next sequence.
		/// </summary>
		private int NextCount(int code, IDbTransaction transaction)
		{
			return _repository.CountForOwner(_ownerId, code, transaction);
		}
	}
}
