/*
 * Holds one outgoing mail record: identifier, number, document name and an optional date.
 */
using System;

namespace valvinia.mod.evrono.Models {
	public class OutMail {
		public Guid mail_id {
			get;
			set;
		}

		public string mail_number {
			get;
			set;
		}

		public string document_name {
			get;
			set;
		}

		public DateTime? date {
			get;
			set;
		}
	}
}
