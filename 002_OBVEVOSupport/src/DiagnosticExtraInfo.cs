/*
 * Carries one diagnostic report's data: the user, product and version, the error's class, message
 * and stack trace, its module and contract, and a list of file names.
 */
namespace OBVEVO.Support {
	using System.Collections.Generic;	

	public class DiagnosticExtraInfo {
		private string _user;

		public string User {
			get { return _user; }
			set { _user = value; }
		}

		private string _product;

		public string Product {
			get { return _product; }
			set { _product = value; }
		}

		private string _productVersion;

		public string ProductVersion {
			get { return _productVersion; }
			set { _productVersion = value; }
		}

		private IList<string> _files;

		/// <summary>
		/// Callers can add to this list but cannot replace it; both constructors create it, so it
		/// is never null.
		/// </summary>
		public IList<string> Files {
			get { return _files; }
			private set { _files = value; }
		}

		/// <summary>The error being reported, and the module and contract it came from (set by the senders).</summary>
		public string Exception_ClassName { get; set; }

		public string Exception_Message { get; set; }

		public string Exception_StackTrace { get; set; }

		public string Module { get; set; }

		public string ContractNumber { get; set; }

		public DiagnosticExtraInfo(string User, string Product, string ProductVersion) {
			this.User = User;
			this.Product = Product;
			this.ProductVersion = ProductVersion;
			Files = new List<string>();
		}

		/// <summary>
		/// Chains to the main constructor, so the three strings start empty rather than null and
		/// Files still gets its list.
		/// </summary>
		public DiagnosticExtraInfo()
			: this(string.Empty, string.Empty, string.Empty) {
		}	
	}
}
