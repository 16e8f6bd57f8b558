/*
 * Describes a debtor's personal finances and family: income, medical costs, unemployment, spouses
 * with their marriage and passport details, and dependents. Each class is a plain property bag
 * with value equality. Equals(object) demands the exact same runtime type and then hands over to
 * the typed Equals, which compares members one by one. GetHashCode folds those same members with a
 * multiply-by-397-then-XOR chain, so objects equal under Equals get equal hashes. Nested objects
 * compare through their own Equals, while the spouse and dependent lists compare through the
 * list's own Equals.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace OBVEVO.Model.Debtors
{
	public class DebtorPhysicalModel : IEquatable<DebtorPhysicalModel>
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string incomeSum;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool unemployed;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string medicationSum;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string reasonMedicationExpenses;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private IList<Spouse> spouses;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private IList<Dependent> dependents;

		// properties
		[Description("Среднемесячный доход")]
		public string IncomeSum
		{
			get { return incomeSum; }
			set { incomeSum = value; }
		}
		[Description("Гражданин признан безработным")]
		public bool Unemployed
		{
			get { return unemployed; }
			set { unemployed = value; }
		}
		[Description("Затраты на лечение")]
		public string MedicationSum
		{
			get { return medicationSum; }
			set { medicationSum = value; }
		}
		[Description("Основание затрат на лечение")]
		public string ReasonMedicationExpenses
		{
			get { return reasonMedicationExpenses; }
			set { reasonMedicationExpenses = value; }
		}
		[Description("Супруги")]
		public IList<Spouse> Spouses
		{
			get { return spouses; }
			set { spouses = value; }
		}
		[Description("Иждивенцы")]
		public IList<Dependent> Dependents
		{
			get { return dependents; }
			set { dependents = value; }
		}

		#region "Equals"

		/// <summary>
		/// Requires the exact runtime type, not just a compatible one, so a derived-type instance
		/// and a base instance are not equal here, and the comparison stays symmetric.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (ReferenceEquals(this, obj))
				return true;
			if (obj.GetType() != GetType())
				return false;
			// After the exact type check the cast cannot fail, and it hands over to the typed
			// overload that holds the member rules.
			return Equals((DebtorPhysicalModel)obj);
		}

		/// <summary>
		/// Typed entry point, also picked up by EqualityComparer&lt;T&gt;.Default; a null argument
		/// is never equal.
		/// </summary>
		public bool Equals(DebtorPhysicalModel other)
		{
			if (other == null)
				return false;
			if (ReferenceEquals(this, other))
				return true;
			// string.Equals is ordinal and case-sensitive, with null equal only to null, so sums
			// kept as text such as "1000" and "1000.00" differ. The lists go through static
			// object.Equals, which treats two nulls as equal and otherwise calls the list's own
			// Equals, reference identity for List<T>.
			return string.Equals(IncomeSum, other.IncomeSum) && Unemployed.Equals(other.Unemployed) && string.Equals(MedicationSum, other.MedicationSum) && string.Equals(ReasonMedicationExpenses, other.ReasonMedicationExpenses) && Equals(Spouses, other.Spouses) && Equals(Dependents, other.Dependents);
		}

		public override int GetHashCode()
		{
			// unchecked lets the multiplications wrap on overflow rather than throw if the project
			// is built with overflow checking.
			unchecked
			{
				int result = IncomeSum != null ? IncomeSum.GetHashCode() : 0;
				// Each step multiplies the running value by 397 and XORs in the next member, with
				// nulls counting as 0, so member order matters. With all strings and lists null
				// and Unemployed true, the chain runs 0, then 0*397^1 = 1, then 397, 157609 and
				// 62570773, after which the product wraps past the int range.
				result = (result * 397) ^ Unemployed.GetHashCode();
				result = (result * 397) ^ (MedicationSum != null ? MedicationSum.GetHashCode() : 0);
				result = (result * 397) ^ (ReasonMedicationExpenses != null ? ReasonMedicationExpenses.GetHashCode() : 0);
				// Lists hash by their own GetHashCode, identity-based for List<T>, matching the
				// way Equals compares them.
				result = (result * 397) ^ (Spouses != null ? Spouses.GetHashCode() : 0);
				result = (result * 397) ^ (Dependents != null ? Dependents.GetHashCode() : 0);
				return result;
			}
		}

		#endregion
	} // end of class DebtorPhysicalModel

	#region "Spouse"

	/// <summary>
	/// Nested Marriage and SpousePassport objects take part in equality by value, not by reference.
	/// </summary>
	public class Spouse : IEquatable<Spouse>
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string lastName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string firstName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string middleName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Marriage marriage;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private SpousePassport passport;
		/// <summary>
		/// Dates here are plain text, so equality goes by exact spelling, and two spellings of one
		/// date differ.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string birthDate;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string birthPlace;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string iNN;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string address;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string iD;

		// properties
		public string LastName
		{
			get { return lastName; }
			set { lastName = value; }
		}
		public string FirstName
		{
			get { return firstName; }
			set { firstName = value; }
		}
		public string MiddleName
		{
			get { return middleName; }
			set { middleName = value; }
		}
		public Marriage Marriage
		{
			get { return marriage; }
			set { marriage = value; }
		}
		public SpousePassport Passport
		{
			get { return passport; }
			set { passport = value; }
		}
		public string BirthDate
		{
			get { return birthDate; }
			set { birthDate = value; }
		}
		public string BirthPlace
		{
			get { return birthPlace; }
			set { birthPlace = value; }
		}
		public string INN
		{
			get { return iNN; }
			set { iNN = value; }
		}
		public string Address
		{
			get { return address; }
			set { address = value; }
		}
		public string ID
		{
			get { return iD; }
			set { iD = value; }
		}

		#region "Equals"

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (ReferenceEquals(this, obj))
				return true;
			if (obj.GetType() != GetType())
				return false;
			return Equals((Spouse)obj);
		}

		public bool Equals(Spouse other)
		{
			if (other == null)
				return false;
			if (ReferenceEquals(this, other))
				return true;
			// All ten members take part. Marriage and Passport go through static Equals, which
			// handles nulls and then reaches the nested class's member-wise Equals, so separately
			// built but matching passports compare equal.
			return string.Equals(LastName, other.LastName) && string.Equals(FirstName, other.FirstName) && string.Equals(MiddleName, other.MiddleName) && Equals(Marriage, other.Marriage) && Equals(Passport, other.Passport) && string.Equals(BirthDate, other.BirthDate) && string.Equals(BirthPlace, other.BirthPlace) && string.Equals(INN, other.INN) && string.Equals(Address, other.Address) && string.Equals(ID, other.ID);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				int result = LastName != null ? LastName.GetHashCode() : 0;
				result = (result * 397) ^ (FirstName != null ? FirstName.GetHashCode() : 0);
				result = (result * 397) ^ (MiddleName != null ? MiddleName.GetHashCode() : 0);
				// Nested objects contribute their own member-wise hashes, so equal spouses keep
				// equal hash codes.
				result = (result * 397) ^ (Marriage != null ? Marriage.GetHashCode() : 0);
				result = (result * 397) ^ (Passport != null ? Passport.GetHashCode() : 0);
				result = (result * 397) ^ (BirthDate != null ? BirthDate.GetHashCode() : 0);
				result = (result * 397) ^ (BirthPlace != null ? BirthPlace.GetHashCode() : 0);
				result = (result * 397) ^ (INN != null ? INN.GetHashCode() : 0);
				result = (result * 397) ^ (Address != null ? Address.GetHashCode() : 0);
				result = (result * 397) ^ (ID != null ? ID.GetHashCode() : 0);
				return result;
			}
		}

		#endregion
	} // end of class Spouse

	#endregion "Spouse"

	#region "Dependent"

	public class Dependent : IEquatable<Dependent>
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string lastName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string firstName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string middleName;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string birthDate;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string livingWageType;

		// properties
		public string LastName
		{
			get { return lastName; }
			set { lastName = value; }
		}
		public string FirstName
		{
			get { return firstName; }
			set { firstName = value; }
		}
		public string MiddleName
		{
			get { return middleName; }
			set { middleName = value; }
		}
		public string BirthDate
		{
			get { return birthDate; }
			set { birthDate = value; }
		}
		public string LivingWageType
		{
			get { return livingWageType; }
			set { livingWageType = value; }
		}

		#region "Equals"

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (ReferenceEquals(this, obj))
				return true;
			if (obj.GetType() != GetType())
				return false;
			return Equals((Dependent)obj);
		}

		public bool Equals(Dependent other)
		{
			if (other == null)
				return false;
			if (ReferenceEquals(this, other))
				return true;
			// LivingWageType is left out here and in GetHashCode, so dependents differing only in
			// it are equal and hash alike.
			return string.Equals(LastName, other.LastName) && string.Equals(FirstName, other.FirstName) && string.Equals(MiddleName, other.MiddleName) && string.Equals(BirthDate, other.BirthDate);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Hashes the same four members that Equals compares, in the same order.
				int result = LastName != null ? LastName.GetHashCode() : 0;
				result = (result * 397) ^ (FirstName != null ? FirstName.GetHashCode() : 0);
				result = (result * 397) ^ (MiddleName != null ? MiddleName.GetHashCode() : 0);
				result = (result * 397) ^ (BirthDate != null ? BirthDate.GetHashCode() : 0);
				return result;
			}
		}

		#endregion
	} // end of class Dependent

	#endregion "Dependent"

	#region "Marriage"

	public class Marriage : IEquatable<Marriage>
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string dateOfMarriage;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string dateOfDivorce;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool existContract;

		// properties
		public string DateOfMarriage
		{
			get { return dateOfMarriage; }
			set { dateOfMarriage = value; }
		}
		public string DateOfDivorce
		{
			get { return dateOfDivorce; }
			set { dateOfDivorce = value; }
		}
		public bool ExistContract
		{
			get { return existContract; }
			set { existContract = value; }
		}

		#region "Equals"

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (ReferenceEquals(this, obj))
				return true;
			if (obj.GetType() != GetType())
				return false;
			return Equals((Marriage)obj);
		}

		public bool Equals(Marriage other)
		{
			if (other == null)
				return false;
			if (ReferenceEquals(this, other))
				return true;
			// A null divorce date equals only another null, so null and an empty string count as
			// different.
			return string.Equals(DateOfMarriage, other.DateOfMarriage) && string.Equals(DateOfDivorce, other.DateOfDivorce) && ExistContract.Equals(other.ExistContract);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				int result = DateOfMarriage != null ? DateOfMarriage.GetHashCode() : 0;
				result = (result * 397) ^ (DateOfDivorce != null ? DateOfDivorce.GetHashCode() : 0);
				// Bool hashes are 1 for true and 0 for false, so with both dates null the result
				// is 1 when a contract exists and 0 otherwise.
				result = (result * 397) ^ ExistContract.GetHashCode();
				return result;
			}
		}

		#endregion
	} // end of class Marriage

	#endregion "Marriage"

	#region "SpousePassport"

	public class SpousePassport : IEquatable<SpousePassport>
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string series;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string number;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string given;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string code;

		// properties
		public string Series
		{
			get { return series; }
			set { series = value; }
		}
		public string Number
		{
			get { return number; }
			set { number = value; }
		}
		public string Given
		{
			get { return given; }
			set { given = value; }
		}
		public string Code
		{
			get { return code; }
			set { code = value; }
		}

		#region "Equals"

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;
			if (ReferenceEquals(this, obj))
				return true;
			if (obj.GetType() != GetType())
				return false;
			return Equals((SpousePassport)obj);
		}

		public bool Equals(SpousePassport other)
		{
			if (other == null)
				return false;
			if (ReferenceEquals(this, other))
				return true;
			// All four strings must match exactly, case included.
			return string.Equals(Series, other.Series) && string.Equals(Number, other.Number) && string.Equals(Given, other.Given) && string.Equals(Code, other.Code);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// With only Code set, the result is just Code's hash, because the zeros from the
				// three null members stay 0 through each multiply-and-XOR.
				int result = Series != null ? Series.GetHashCode() : 0;
				result = (result * 397) ^ (Number != null ? Number.GetHashCode() : 0);
				result = (result * 397) ^ (Given != null ? Given.GetHashCode() : 0);
				result = (result * 397) ^ (Code != null ? Code.GetHashCode() : 0);
				return result;
			}
		}

		#endregion
	} // end of class SpousePassport

	#endregion "SpousePassport"
} // end of namespace OBVEVO.Model.Debtors
