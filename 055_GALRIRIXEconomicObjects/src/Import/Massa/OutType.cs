/*
 * String constants for the output types of Massa parsers: one general type and one for each of the
 * four Massa kinds.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class OutType : OutTypeBase
    {
        public const string Massa = "Massa";
        public const string MassaObject = "MassaObject";
        public const string MassaCash = "MassaCash";
        public const string MassaNDS = "MassaNDS";
        public const string MassaDeptorsDebt = "MassaDeptorsDebt";
    }
}
