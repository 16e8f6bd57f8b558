/*
 * Describes one real-estate object through text fields and a numeric area, and gives it value
 * equality. Two instances are equal when all eleven properties match, and the hash code is built
 * from the same eleven properties in the same order. Dates and registration numbers are kept as
 * strings, so equality compares their text, not parsed values.
 */
using System;

namespace OBVEVO.Model
{
    /// <summary>
    /// Недвижимое имущество
    /// </summary>
    public class RealEstateInfo
    {
        /// <summary>
        /// Назначение ( жилое / нежилое)
        /// </summary>
        public string Appointment { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        public string Address { get; set; }

        /// <summary>
        /// Площадь
        /// </summary>
        public double SquareObject { get; set; }

        /// <summary>
        /// Кадастровый номер
        /// </summary>
        public string KadastrNumber { get; set; }

        /// <summary>
        /// Вид права
        /// </summary>
        public string VidRight { get; set; }

        /// <summary>
        /// Дата государственной регистрации
        /// </summary>
        public string DateGosReg { get; set; }

        /// <summary>
        /// Номер в реестре
        /// </summary>
        public string NumberGosReg { get; set; }

        /// <summary>
        /// Наименование нормативного акта, определяющего основание государственной регистрации права;
        /// наименование и номер нормативного акта, определяющего основание государственной регистрации сделки;
        /// дата государственной регистрации
        /// </summary>
        public string FoundationGosReg { get; set; }

        /// <summary>
        /// Дата прекращения права
        /// </summary>
        public string DateTerminationRight { get; set; }

        /// <summary>
        /// Ограничения (обременения) права
        /// </summary>
        public string RestrictionRight { get; set; }

        /// <summary>
        /// Takes part in equality and the hash code like the documented properties.
        /// </summary>
        public string Info { get; set; }

        /// <summary>
        /// Requires the exact same runtime type, so an instance of a derived class never equals a
        /// base one; it then defers to the typed Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj)) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != this.GetType()) return false;
            return Equals((RealEstateInfo) obj);
        }

        public override int GetHashCode()
        {
            {
                // Each step multiplies the running value by 397 and XORs in the next property's
                // hash, a null string counting as 0; for example, with Appointment null the first
                // value is 0, so after the next line it is just the hash of Address.
                int hashCode = (Appointment != null ? Appointment.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (Address != null ? Address.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ SquareObject.GetHashCode();
                hashCode = (hashCode*397) ^ (KadastrNumber != null ? KadastrNumber.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (VidRight != null ? VidRight.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (DateGosReg != null ? DateGosReg.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (NumberGosReg != null ? NumberGosReg.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (FoundationGosReg != null ? FoundationGosReg.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (DateTerminationRight != null ? DateTerminationRight.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (RestrictionRight != null ? RestrictionRight.GetHashCode() : 0);
                hashCode = (hashCode*397) ^ (Info != null ? Info.GetHashCode() : 0);
                return hashCode;
            }
        }

        public bool Equals(RealEstateInfo other)
        {
            // A null argument is never equal; the same reference always is.
            if (ReferenceEquals(null, other)) return false;
            if (ReferenceEquals(this, other)) return true;
            // Strings are compared ordinally and case-sensitively, two nulls being equal; the area
            // goes through object Equals on double, under which NaN equals NaN.
            return string.Equals(Appointment, other.Appointment) && string.Equals(Address, other.Address) && Equals(SquareObject, other.SquareObject) && string.Equals(KadastrNumber, other.KadastrNumber) && string.Equals(VidRight, other.VidRight) && string.Equals(DateGosReg, other.DateGosReg) && string.Equals(NumberGosReg, other.NumberGosReg) && string.Equals(FoundationGosReg, other.FoundationGosReg) && string.Equals(DateTerminationRight, other.DateTerminationRight) && string.Equals (Info, other.Info) && string.Equals(RestrictionRight, other.RestrictionRight);
        }
    }
}
