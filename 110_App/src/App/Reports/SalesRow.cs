/*
 * Holds one row of the sales spreadsheet, built in a single constructor call from a selected
 * procedure item, a transaction, a procedure row and the optional related account, entry, contact
 * and creditor rows. The constructor turns each source value into display text or a typed value,
 * partly through the private Format helpers, and replaces null-flagged fields with empty strings.
 * The getters then supply SalesReport.WriteToSheet.
 */
#pragma warning disable 1591

namespace App.Reports {
    
    
    public class SalesRow : App.Data5.IRowData {
        
        private string region;
		
		private string account;
		
		private string product;
		
		private string customer;
		
		private System.DateTime orderDate;
		
		private System.DateTime dueDate;
		
		private string grade;
		
		private string category;
		
		private string rating;
		
		private string remarks;
		
		private decimal amount;
		
		private string contact;
		
		private string email;
		
		private string phone;
		
		private string address;
		
		public string GetRegion() {
            return this.region;
        }
		public void SetRegion(string value) {
            this.region = value;
        }

		public string GetAccount() {
            return this.account;
        }
		public void SetAccount(string value) {
            this.account = value;
        }

		public string GetProduct() {
            return this.product;
        }
		public void SetProduct(string value) {
            this.product = value;
        }

		public string GetCustomer() {
            return this.customer;
        }
		public void SetCustomer(string value) {
            this.customer = value;
        }

		public System.DateTime GetOrderDate() {
            return this.orderDate;
        }
		public void SetOrderDate(System.DateTime value) {
            this.orderDate = value;
        }

		public System.DateTime GetDueDate() {
            return this.dueDate;
        }
		public void SetDueDate(System.DateTime value) {
            this.dueDate = value;
        }

		public string GetGrade() {
            return this.grade;
        }
		public void SetGrade(string value) {
            this.grade = value;
        }

		public string GetCategory() {
            return this.category;
        }
		public void SetCategory(string value) {
            this.category = value;
        }

		public string GetRating() {
            return this.rating;
        }
		public void SetRating(string value) {
            this.rating = value;
        }

		public string GetRemarks() {
            return this.remarks;
        }
		public void SetRemarks(string value) {
            this.remarks = value;
        }

		public decimal GetAmount() {
            return this.amount;
        }
		public void SetAmount(decimal value) {
            this.amount = value;
        }

		public string GetContact() {
            return this.contact;
        }
		public void SetContact(string value) {
            this.contact = value;
        }

		public string GetEmail() {
            return this.email;
        }
		public void SetEmail(string value) {
            this.email = value;
        }

		public string GetPhone() {
            return this.phone;
        }
		public void SetPhone(string value) {
            this.phone = value;
        }

		public string GetAddress() {
            return this.address;
        }
		public void SetAddress(string value) {
            this.address = value;
        }
		
		/// <summary>
		/// item, transaction and procedure are dereferenced directly. accountRow, entry, contactRow
		/// and creditor may be null, and each then yields empty text.
		/// </summary>
		public SalesRow(App.Data5.ProcedureItem item, DataSync.AccountDataSet.TransactionRow transaction, DataSync.AccountDataSet.AccountRow accountRow, CreditorRegistry.AccountSet.AccountEntry entry, CreditorRegistry.BankContactCollection.ContactRow contactRow, CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow creditor, CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure) {
			this.SetRegion(item.ShortManagerName);
			this.SetAccount(string.Format(App.Resources.StringTable.BQ(), item.ShortDebtorName, item.ShortProcedureType));
			this.SetOrderDate(transaction.Date);
			this.SetDueDate(transaction.I);
			this.SetGrade(this.FormatGrade(transaction, creditor));
			this.SetCategory(this.FormatCategory(transaction, creditor));
			this.SetRating(this.FormatRating(creditor));
			this.SetRemarks(accountRow?.Email ?? string.Empty);
			// Amount is 0 when the U() check holds; otherwise it is the transaction's Fee.
			this.SetAmount(transaction.U() ? 0m : transaction.Fee);
			this.SetContact(this.FormatContact(entry, contactRow));
			this.SetEmail(transaction.aF() ? string.Empty : transaction.h);
			this.SetPhone(transaction.V() ? string.Empty : transaction.c);
			this.SetAddress(this.FormatAddress(transaction));
			this.SetCustomer(item.DebtorInn);
			this.SetProduct(procedure.Bg() ? string.Empty : procedure.G);
        }
		
		/// <summary>
		/// Returns empty unless both entry and contact are present. The name shown is x, or b when
		/// Bv() holds or x is empty, and it is formatted together with entry.B.
		/// </summary>
		private string FormatContact(CreditorRegistry.AccountSet.AccountEntry entry, CreditorRegistry.BankContactCollection.ContactRow contactRow) {
			if (contactRow == null || entry == null) {
				return string.Empty;
			}
			return string.Format(App.Resources.StringTable.bI(), contactRow.Bv() || string.IsNullOrEmpty(contactRow.x) ? contactRow.b : contactRow.x, entry.B);
        }
		
		/// <summary>
		/// Maps the creditor's StatusCode to a grade by subtracting 10. Creditors from FindCreditor
		/// have codes 11 to 15, so grades run 1 to 5; for example, 13 gives 3.
		/// </summary>
		private string FormatGrade(DataSync.AccountDataSet.TransactionRow transaction, CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow creditor) {
			if (creditor != null) {
				return (creditor.StatusCode - 10).ToString();
			}
			return string.Empty;
        }
		
		/// <summary>
		/// Only transactions with Amount 2 get a category: lf() when aL() is false and k is true,
		/// and le() otherwise. Any other Amount gives empty.
		/// </summary>
		private string FormatCategory(DataSync.AccountDataSet.TransactionRow transaction, CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow creditor) {
			if (transaction.Amount == 2) {
				if (transaction.aL()) {
					return App.Resources.StringTable.le();
				}
				if (transaction.k) {
					return App.Resources.StringTable.lf();
				}
				return App.Resources.StringTable.le();
			}
			return string.Empty;
        }
		
		private string FormatRating(CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow creditor) {
			// Needs a creditor with IsVerified2 set and at least one record counted for its
			// Identifier. Because && short-circuits, the count query runs only after the first two
			// checks pass.
			if ((creditor != null) && (creditor.IsVerified2) && Accounting.RecordRepository2.CountByOwner(creditor.Identifier) > 0) {
				return App.Resources.StringTable.lf();
			}
			return string.Empty;
        }
		
		/// <summary>
		/// When aH() holds, builds the text from four optional fields and the short date, each
		/// blank when its null check holds. The third field falls back to c when D is empty.
		/// Otherwise i is returned as it is.
		/// </summary>
		private string FormatAddress(DataSync.AccountDataSet.TransactionRow transaction) {
			if (transaction.aH()) {
                string first = transaction.aC() ? string.Empty : transaction.G;
                string second = transaction.aE() ? string.Empty : transaction.H;
                string third = transaction.W() ? string.Empty : transaction.D;
                string fourth = transaction.X() ? string.Empty : transaction.d;
                string date = transaction.T() ? string.Empty : transaction.Date.ToShortDateString();
                if (string.IsNullOrEmpty(third)) {
                    third = transaction.V() ? string.Empty : transaction.c;
                }
                return AppointmentSync.AccountRepository2.BuildDescription(first, second, third, fourth, date, false);
            } else {
                return transaction.i;
            }
        }
		/// <summary>
		/// Returns values in the WriteToSheet order, but without the customer column and with the
		/// account lacking its product suffix.
		/// </summary>
		public object[] FirstName() {
            return new object[] {
					this.GetRegion(),
					this.GetAccount(),
					this.GetOrderDate(),
					this.GetDueDate(),
					this.GetGrade(),
					this.GetCategory(),
					this.GetRating(),
					this.GetRemarks(),
					this.GetAmount(),
					this.GetContact(),
					this.GetEmail(),
					this.GetPhone(),
					this.GetAddress()};
        }
    }
}
