/*
 * Builds a manager's display name from the lastname, firstname and middlename members of a dynamic
 * object.
 */
using System;
using valvinia.mod.soldebex.bind_gartaro;

namespace valvinia.soldebex.test.bind
{
    using valvinia.mod.bind_gartaro;
    using IМетоды = valvinia.mod.soldebex.bind_gartaro.IМетоды;

    /// <summary>
    /// Class Tested_over_gartaro_db.
    /// </summary>
    /// <seealso cref="System.MarshalByRefObject" />
    /// <seealso cref="valvinia.mod.soldebex.bind_gartaro.IМетоды" />
    /// <seealso cref="valvinia.mod.bind_gartaro.IГенератор_документов" />
    /// <seealso cref="System.IDisposable" />
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
    {
        private static string GetManagerName(dynamic manager)
        {
            // A null converted part becomes empty, but the separating space is always kept, so a
            // manager with neither a last nor a first name yields a single space.
            var name = (ToNullableString(manager.lastname) ?? string.Empty) + " " +
                       (ToNullableString(manager.firstname) ?? string.Empty);
            var middleName = ToNullableString(manager.middlename);
            // The middle name is appended only when it has text, so names without one get no
            // trailing space.
            if (!string.IsNullOrEmpty(middleName))
                name += " " + middleName;
            return name;
        }
    }
}
