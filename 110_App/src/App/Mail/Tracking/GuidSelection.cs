/*
 * Carries an on/off flag, a sequence of GUIDs to include, a sequence to exclude and a window to
 * act as owner. The two Has methods let callers treat a missing sequence and an empty one the same
 * way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace App.Mail.Tracking
{
	public class GuidSelection
	{
		private bool isEnabled;

		/// <summary>
		/// The setter keeps the reference it is given, so later changes to the caller's collection
		/// show through here.
		/// </summary>
		private global::System.Collections.Generic.IEnumerable<global::System.Guid> includedIds;

		private global::System.Collections.Generic.IEnumerable<global::System.Guid> excludedIds;

		private global::System.Windows.Forms.IWin32Window owner;

		[global::System.Runtime.CompilerServices.SpecialName]
		public bool GetIsEnabled()
		{
			return this.isEnabled;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetIsEnabled(bool value)
		{
			this.isEnabled = value;
		}

		/// <summary>
		/// True only when the sequence is non-null and yields at least one GUID. Each call starts a
		/// new enumeration through Any, so a deferred query runs its source again every time.
		/// </summary>
		public bool HasIncludedIds()
		{
			return this.GetIncludedIds() != null && this.GetIncludedIds().Any<global::System.Guid>();
		}

		public bool HasExcludedIds()
		{
			return this.GetExcludedIds() != null && this.GetExcludedIds().Any<global::System.Guid>();
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::System.Collections.Generic.IEnumerable<global::System.Guid> GetIncludedIds()
		{
			return this.includedIds;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetIncludedIds(global::System.Collections.Generic.IEnumerable<global::System.Guid> value)
		{
			this.includedIds = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::System.Collections.Generic.IEnumerable<global::System.Guid> GetExcludedIds()
		{
			return this.excludedIds;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetExcludedIds(global::System.Collections.Generic.IEnumerable<global::System.Guid> value)
		{
			this.excludedIds = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::System.Windows.Forms.IWin32Window GetOwner()
		{
			return this.owner;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetOwner(global::System.Windows.Forms.IWin32Window value)
		{
			this.owner = value;
		}
	}
}
