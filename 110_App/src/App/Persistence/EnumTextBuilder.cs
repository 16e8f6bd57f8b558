/*
 * Adapts the non-generic IEnumFormatter call to the typed FormatEnum: a null value is formatted as
 * default(T0), and any other value is cast to T0.
 */
namespace App.Persistence {
    using System;

    public abstract class EnumTextBuilder<T0> : App.Dialogs2.IEnumFormatter where T0 : Enum {
        protected abstract string FormatEnum(T0 value, string reasons = null, string separator = ", ");

        public string FormatEnum(System.Enum value, string reasons = null, string separator = ", ") {
            if (value == null)
                return FormatEnum(default(T0), reasons, separator);
            return FormatEnum((T0)(object)value, reasons, separator);
        }
    }

}
