/*
 * Holds the data for one procedure entry: an active flag, a code, a title, a GUID id, and three
 * free-text fields for description, notes and category. Each value sits in a private field behind
 * a get/set method pair with no checks, so the object accepts any combination.
 */
using System;

namespace App.Mail.Tracking
{
	public class ProcedureRecord
	{
		/// <summary>
		/// False until it is set, so a new record reads as inactive.
		/// </summary>
		private bool isActive;
		private string procedureCode;

		/// <summary>
		/// The text fields start as null, not as empty strings, until their setters run.
		/// </summary>
		private string procedureTitle;

		/// <summary>
		/// Guid is a struct, so an unset record still holds default(Guid) here rather than null.
		/// </summary>
		private Guid procedureId;

		private string description;

		private string notes;

		private string category;

		[global::System.Runtime.CompilerServices.SpecialName]
		public bool GetIsActive()
		{
			return this.isActive;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetIsActive(bool value)
		{
			this.isActive = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetProcedureCode()
		{
			return this.procedureCode;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetProcedureCode(string value)
		{
			this.procedureCode = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetProcedureTitle()
		{
			return this.procedureTitle;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetProcedureTitle(string value)
		{
			this.procedureTitle = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public Guid GetProcedureId()
		{
			return this.procedureId;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetProcedureId(Guid value)
		{
			this.procedureId = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetDescription()
		{
			return this.description;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetDescription(string value)
		{
			this.description = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetNotes()
		{
			return this.notes;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetNotes(string value)
		{
			this.notes = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public string GetCategory()
		{
			return this.category;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetCategory(string value)
		{
			this.category = value;
		}
	}
}
