/*
 * Real-estate record with value equality: Equals(object) screens out null, same reference and a
 * different runtime type before handing off to the typed Equals, which compares all eleven
 * properties, and GetHashCode mixes those same eleven properties so equal instances hash alike.
 * Every property is settable, so an instance whose fields change after it is used as a dictionary
 * key or set member gets a different hash.
 */
using System;

namespace OBVEVO.Domain.ItemInfo
{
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
        
        public string Info { get; set; }

        public string RestrictionRight { get; set; }

        public override bool Equals(object obj)
        {
            if (obj is null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Requiring the exact runtime type means a subclass instance never equals a base
            // instance, which keeps equality symmetric.
            if (obj.GetType() != GetType())
            {
                return false;
            }

            // The cast cannot fail after the type check and selects the Equals(RealEstateInfo)
            // overload.
            return Equals((RealEstateInfo)obj);
        }

        public override int GetHashCode()
        {
            // unchecked lets the multiply-and-xor steps wrap around on overflow instead of
            // throwing when the build checks arithmetic.
            unchecked
            {
                // Each later step multiplies the running hash by 397 and xors in the next field,
                // so field order matters and a null string adds 0; for example, a null Appointment
                // and an Address hashing to h give 0 * 397 ^ h = h after two steps.
                var hashCode = Appointment != null ? Appointment.GetHashCode() : 0;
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
        /// Typed comparison used by Equals(object); null gives false and the same reference gives
        /// true without comparing fields.
        /// </summary>
        public bool Equals(RealEstateInfo other)
        {
            if (other is null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // string.Equals compares ordinally and treats two nulls as equal; the area goes
            // through object.Equals, which boxes both doubles and uses Double.Equals, so two NaN
            // areas count as equal.
            return string.Equals(Appointment, other.Appointment)
                && string.Equals(Address, other.Address)
                && Equals(SquareObject, other.SquareObject)
                && string.Equals(KadastrNumber, other.KadastrNumber)
                && string.Equals(VidRight, other.VidRight)
                && string.Equals(DateGosReg, other.DateGosReg)
                && string.Equals(NumberGosReg, other.NumberGosReg)
                && string.Equals(FoundationGosReg, other.FoundationGosReg)
                && string.Equals(DateTerminationRight, other.DateTerminationRight)
                && string.Equals(Info, other.Info)
                && string.Equals(RestrictionRight, other.RestrictionRight);
        }
    }
}
