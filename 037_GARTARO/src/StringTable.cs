// The hidden string table of the licence library: every accessor goes through Decode, which decodes nothing.
namespace StringTables
{
    internal static class StringTable
    {
        private static string Decode() => throw new System.NotSupportedException("The string data of this table is not part of the sources.");

        internal static string GetString0() => Decode();
        internal static string GetString1() => Decode();
        internal static string GetString2() => Decode();
        internal static string GetString3() => Decode();
        internal static string GetString4() => Decode();
        internal static string GetString5() => Decode();
        internal static string GetString6() => Decode();
        internal static string GetString7() => Decode();
        internal static string GetString8() => Decode();
        internal static string GetString9() => Decode();
        internal static string GetString10() => Decode();
        internal static string GetString11() => Decode();
        internal static string GetString12() => Decode();
        internal static string GetString13() => Decode();
        internal static string GetString14() => Decode();
        internal static string GetString15() => Decode();
        internal static string GetString16() => Decode();
        internal static string GetString17() => Decode();
        internal static string GetString18() => Decode();
        internal static string GetString19() => Decode();
        internal static string GetString20() => Decode();
        internal static string GetString21() => Decode();
        internal static string GetString22() => Decode();
        internal static string GetString23() => Decode();
        internal static string GetString24() => Decode();
        internal static string GetString25() => Decode();
        internal static string GetString26() => Decode();
        internal static string GetString27() => Decode();
        internal static string GetString28() => Decode();
        internal static string GetString29() => Decode();
        internal static string GetString30() => Decode();
        internal static string GetString31() => Decode();
        internal static string GetString32() => Decode();
        internal static string GetString33() => Decode();
        internal static string GetString34() => Decode();
        internal static string GetString35() => Decode();
        internal static string GetString36() => Decode();
        internal static string GetString37() => Decode();
        internal static string GetString38() => Decode();
    }
}
