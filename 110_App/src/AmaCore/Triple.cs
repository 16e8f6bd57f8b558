/*
 * Holds three values of independent types in a read-only triple that compares and hashes by
 * content. The constructor sets the fields once and nothing changes them afterwards, so the hash
 * stays stable. ToString renders all three values through a format string taken from the resource
 * table.
 */
using System;
using System.Diagnostics;
using App.Resources;

namespace AmaCore
{
	[DebuggerDisplay("типДокументаОПримененииПравил={First}, датаОснования={Second}, датаРезолютивнойЧасти={Third}")]
	internal sealed class Triple<T0, T1, T2> : IEquatable<Triple<T0, T1, T2>>
	{
		private readonly T0 first;

		private readonly T1 second;

		private readonly T2 third;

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

		public T2 Third
		{
			get
			{
				return this.third;
			}
		}

		public Triple(T0 first, T1 second, T2 third)
		{
			this.first = first;
			this.second = second;
			this.third = third;
		}

		public override string ToString()
		{
			return string.Format((IFormatProvider)null, StringTable.tC(), new object[] { this.first, this.second, this.third });
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Starts from a seed constant. For each field it adds that field's hash, or 0 for
				// null, and multiplies by the same constant. Unchecked lets the products wrap
				// instead of throwing. With all fields null, the result is just the wrapped seed
				// product.
				int hash = -1556318555 * -1521134295;
				hash = (hash + ((object)this.first != null ? this.first.GetHashCode() : 0)) * -1521134295;
				hash = (hash + ((object)this.second != null ? this.second.GetHashCode() : 0)) * -1521134295;
				return hash + ((object)this.third != null ? this.third.GetHashCode() : 0);
			}
		}

		public bool Equals(Triple<T0, T1, T2> other)
		{
			if (other == null)
			{
				return false;
			}
			object value = this.first;
			object otherValue = other.first;
			// When both values are non-null they are compared with Equals. Otherwise the fields
			// match only when both are null, so a null never matches a non-null.
			if (!(value != null && otherValue != null ? value.Equals(otherValue) : value == otherValue))
			{
				return false;
			}
			value = this.second;
			otherValue = other.second;
			if (!(value != null && otherValue != null ? value.Equals(otherValue) : value == otherValue))
			{
				return false;
			}
			value = this.third;
			otherValue = other.third;
			if (value == null || otherValue == null)
			{
				return value == otherValue;
			}
			return value.Equals(otherValue);
		}

		public override bool Equals(object obj)
		{
			// A null argument or an object of another type becomes null through the cast, so the
			// result is false.
			return this.Equals(obj as Triple<T0, T1, T2>);
		}
	}
}
