/*
 * Holds one real-estate record with eleven properties: ten strings and the double SquareObject.
 * Equality compares the values of all eleven properties. GetHashCode combines the same eleven, so
 * equal records get equal hashes and work as dictionary keys or with Distinct.
 */
using System;

namespace OBVEVO.Domain.ItemInfo
{
    /// <summary>
    /// Объект, сгенерированный по шаблону "Отчет об оценке недвижимости"
    /// </summary>
    public class RealEstateInfo
    {
        public string Appointment { get; set; }
        public string Address { get; set; }
        public double SquareObject { get; set; }
        public string KadastrNumber { get; set; }
        public string VidRight { get; set; }
        public string DateGosReg { get; set; }
        public string NumberGosReg { get; set; }
        public string FoundationGosReg { get; set; }
        public string DateTerminationRight { get; set; }
        public string RestrictionRight { get; set; }
        public string Info { get; set; }

        /// <summary>
        /// Returns false for null or for an object of any other exact runtime type, so a subclass
        /// instance never equals a base instance. Otherwise it defers to the typed Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != GetType()) return false;
            return Equals((RealEstateInfo)obj);
        }

        /// <summary>
        /// Each step multiplies the running hash by 397 and XORs in the next property's hash, with
        /// a null string counting as 0. Unchecked lets the multiplication wrap on overflow instead
        /// of throwing. The properties are settable, so changing one after the object is used as a
        /// key makes it unfindable.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                var hashCode = (Appointment != null ? Appointment.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Address != null ? Address.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ SquareObject.GetHashCode();
                hashCode = (hashCode * 397) ^ (KadastrNumber != null ? KadastrNumber.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (VidRight != null ? VidRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (DateGosReg != null ? DateGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (NumberGosReg != null ? NumberGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (FoundationGosReg != null ? FoundationGosReg.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (DateTerminationRight != null ? DateTerminationRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (RestrictionRight != null ? RestrictionRight.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (Info != null ? Info.GetHashCode() : 0);

                return hashCode;
            }
        }

        /// <summary>
        /// Compares the strings with ordinal, case-sensitive equality and SquareObject with
        /// double.Equals. double.Equals treats two NaN values as equal, which agrees with
        /// GetHashCode.
        /// </summary>
        public bool Equals(RealEstateInfo other)
        {
            if (ReferenceEquals(null, other)) return false;
            if (ReferenceEquals(this, other)) return true;
            return string.Equals(Appointment, other.Appointment) && string.Equals(Address, other.Address) &&
                   SquareObject.Equals(other.SquareObject) && string.Equals(KadastrNumber, other.KadastrNumber) &&
                   string.Equals(VidRight, other.VidRight) && string.Equals(DateGosReg, other.DateGosReg) &&
                   string.Equals(NumberGosReg, other.NumberGosReg) &&
                   string.Equals(FoundationGosReg, other.FoundationGosReg) &&
                   string.Equals(DateTerminationRight, other.DateTerminationRight) &&
                   string.Equals(Info, other.Info) &&
                   string.Equals(RestrictionRight, other.RestrictionRight);
        }
    }
}
