/*
 * Holds one debtor record as twelve string properties, each backed by a private field and bound by
 * a JsonProperty attribute to a camelCase JSON key, so Newtonsoft.Json reads and writes it by key.
 * The accessors store and return values as given, with no checks, so null or empty strings pass
 * through unchanged.
 */
using Newtonsoft.Json;

namespace App.DocumentScanning {
	public class DebtorDetails {
		private string role;
		private string address;
		private string phone;
		private string fax;
		private string email;
		private string headerId;
		private string debtorName;
		private string managerName;
		private string memberOf;
		private string debtorInn;
		private string debtorKpp;
		private string debtorAddress;
		/// <summary>
		/// Every JsonProperty name matches its field name; renaming a C# property keeps the JSON
		/// key, but editing the attribute string changes the serialized format.
		/// </summary>
		[JsonProperty("role")]
		public string Role {
			get {
				return role;
			}
			set {
				role = value;
			}
		}

		[JsonProperty("address")]
		public string Address {
			get {
				return address;
			}
			set {
				address = value;
			}
		}

		[JsonProperty("phone")]
		public string Phone {
			get {
				return phone;
			}
			set {
				phone = value;
			}
		}

		[JsonProperty("fax")]
		public string Fax {
			get {
				return fax;
			}
			set {
				fax = value;
			}
		}

		[JsonProperty("email")]
		public string Email {
			get {
				return email;
			}
			set {
				email = value;
			}
		}

		[JsonProperty("headerId")]
		public string HeaderId {
			get {
				return headerId;
			}
			set {
				headerId = value;
			}
		}

		[JsonProperty("debtorName")]
		public string DebtorName {
			get {
				return debtorName;
			}
			set {
				debtorName = value;
			}
		}

		[JsonProperty("managerName")]
		public string ManagerName {
			get {
				return managerName;
			}
			set {
				managerName = value;
			}
		}

		[JsonProperty("memberOf")]
		public string MemberOf {
			get {
				return memberOf;
			}
			set {
				memberOf = value;
			}
		}

		/// <summary>
		/// Kept as a string rather than a number, so the value round-trips exactly as received.
		/// </summary>
		[JsonProperty("debtorInn")]
		public string DebtorInn {
			get {
				return debtorInn;
			}
			set {
				debtorInn = value;
			}
		}

		[JsonProperty("debtorKpp")]
		public string DebtorKpp {
			get {
				return debtorKpp;
			}
			set {
				debtorKpp = value;
			}
		}

		[JsonProperty("debtorAddress")]
		public string DebtorAddress {
			get {
				return debtorAddress;
			}
			set {
				debtorAddress = value;
			}
		}
	}
}
