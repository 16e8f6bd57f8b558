/*
 * Defines small generic holders for two values. ProcedureCall can be changed through its setters
 * and keeps reference equality, since it overrides only ToString. ReportArchiveRoot, Pair and
 * ArchiveRootInfo are read-only pairs that compare and hash by content. Each uses the same scheme
 * with its own seed constant and formats its values through its own resource format string.
 */
using System;
using System.Diagnostics;
using App.Resources;

namespace AppointmentSync
{
	[DebuggerDisplay("id={ProcedureId}, procedureName={ProcedureName}")]
	internal sealed class ProcedureCall<T0, T1>
	{
		/// <summary>
		/// Both fields can be replaced after construction through the setters. Because equality and
		/// hashing stay reference-based, changing them does not move an instance within a hash set.
		/// </summary>
		private T0 procedureId;

		private T1 procedureName;

		public T0 ProcedureId
		{
			get
			{
				return this.procedureId;
			}
			set
			{
				this.procedureId = value;
			}
		}

		public T1 ProcedureName
		{
			get
			{
				return this.procedureName;
			}
			set
			{
				this.procedureName = value;
			}
		}

		public ProcedureCall(T0 id, T1 procedureName)
		{
			this.procedureId = id;
			this.procedureName = procedureName;
		}

		public override string ToString()
		{
			return string.Format((IFormatProvider)null, StringTable.tc(), new object[] { this.procedureId, this.procedureName });
		}
	}

	[DebuggerDisplay("rArhiv={First}, rRoot={Second}")]
	internal sealed class ReportArchiveRoot<T0, T1> : IEquatable<ReportArchiveRoot<T0, T1>>
	{
		private readonly T0 first;

		private readonly T1 second;

		public T0 First
		{
			get
			{
				return this.first;
			}
		}

		public T1 Second
		{
			get
			{
				return this.second;
			}
		}

		public ReportArchiveRoot(T0 rArhiv, T1 rRoot)
		{
			this.first = rArhiv;
			this.second = rRoot;
		}

		public override string ToString()
		{
			return string.Format((IFormatProvider)null, StringTable.tD(), new object[] { this.first, this.second });
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Multiplies the seed by the shared constant, adds the first field's hash (0 for
				// null) and multiplies again, then adds the second field's hash. The arithmetic
				// wraps on overflow. With both fields null, the result is the wrapped seed product
				// alone.
				int hash = 2058103711 * -1521134295;
				hash = (hash + ((object)this.first != null ? this.first.GetHashCode() : 0)) * -1521134295;
				return hash + ((object)this.second != null ? this.second.GetHashCode() : 0);
			}
		}

		public bool Equals(ReportArchiveRoot<T0, T1> other)
		{
			if (other == null)
			{
				return false;
			}
			object value = this.first;
			object otherValue = other.first;
			// Fields match when both are non-null and Equals agrees, or when both are null.
			if (!(value != null && otherValue != null ? value.Equals(otherValue) : value == otherValue))
			{
				return false;
			}
			value = this.second;
			otherValue = other.second;
			if (value == null || otherValue == null)
			{
				return value == otherValue;
			}
			return value.Equals(otherValue);
		}

		public override bool Equals(object obj)
		{
			// Any object that is not a ReportArchiveRoot with the same type arguments becomes null
			// and compares unequal.
			return this.Equals(obj as ReportArchiveRoot<T0, T1>);
		}
	}

	[DebuggerDisplay("c1={First}, c2={Second}")]
	internal sealed class Pair<T0, T1> : IEquatable<Pair<T0, T1>>
	{
		private readonly T0 first;

		private readonly T1 second;

		public T0 First
		{
			get
			{
				return this.first;
			}
		}

		public T1 Second
		{
			get
			{
				return this.second;
			}
		}

		public Pair(T0 c1, T1 c2)
		{
			this.first = c1;
			this.second = c2;
		}

		public override string ToString()
		{
			return string.Format((IFormatProvider)null, StringTable.td(), new object[] { this.first, this.second });
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Uses the same scheme as ReportArchiveRoot with a different seed, so a Pair and a
				// ReportArchiveRoot holding the same values usually hash differently.
				int hash = -813932710 * -1521134295;
				hash = (hash + ((object)this.first != null ? this.first.GetHashCode() : 0)) * -1521134295;
				return hash + ((object)this.second != null ? this.second.GetHashCode() : 0);
			}
		}

		public bool Equals(Pair<T0, T1> other)
		{
			if (other == null)
			{
				return false;
			}
			object value = this.first;
			object otherValue = other.first;
			if (!(value != null && otherValue != null ? value.Equals(otherValue) : value == otherValue))
			{
				return false;
			}
			value = this.second;
			otherValue = other.second;
			// Once the first fields match, a null second field equals only another null.
			if (value == null || otherValue == null)
			{
				return value == otherValue;
			}
			return value.Equals(otherValue);
		}

		public override bool Equals(object obj)
		{
			return this.Equals(obj as Pair<T0, T1>);
		}
	}

	[DebuggerDisplay("arhiv={First}, root={Second}")]
	internal sealed class ArchiveRootInfo<T0, T1> : IEquatable<ArchiveRootInfo<T0, T1>>
	{
		private readonly T0 first;

		private readonly T1 second;

		public T0 First
		{
			get
			{
				return this.first;
			}
		}

		public T1 Second
		{
			get
			{
				return this.second;
			}
		}

		public ArchiveRootInfo(T0 arhiv, T1 root)
		{
			this.first = arhiv;
			this.second = root;
		}

		public override string ToString()
		{
			return string.Format((IFormatProvider)null, StringTable.tE(), new object[] { this.first, this.second });
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Uses the same hashing scheme with this type's own seed.
				int hash = 106076901 * -1521134295;
				hash = (hash + ((object)this.first != null ? this.first.GetHashCode() : 0)) * -1521134295;
				return hash + ((object)this.second != null ? this.second.GetHashCode() : 0);
			}
		}

		public bool Equals(ArchiveRootInfo<T0, T1> other)
		{
			if (other == null)
			{
				return false;
			}
			object value = this.first;
			object otherValue = other.first;
			// First fields are compared before the second ones. A mismatch returns false at once,
			// without reading the second fields.
			if (!(value != null && otherValue != null ? value.Equals(otherValue) : value == otherValue))
			{
				return false;
			}
			value = this.second;
			otherValue = other.second;
			if (value == null || otherValue == null)
			{
				return value == otherValue;
			}
			return value.Equals(otherValue);
		}

		public override bool Equals(object obj)
		{
			// A null or wrongly typed argument ends up as null here and yields false.
			return this.Equals(obj as ArchiveRootInfo<T0, T1>);
		}
	}
}
