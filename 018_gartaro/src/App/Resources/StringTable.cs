using System;

// The hidden string table of the exposure dialogs and lists: every accessor goes through
// DecodeString, which decodes nothing.
namespace App.Resources
{
    internal static class StringTable
    {
        public static string aKm() => DecodeString(nameof(aKm));
        public static string atJ() => DecodeString(nameof(atJ));
        public static string Bag() => DecodeString(nameof(Bag));
        public static string Bdz() => DecodeString(nameof(Bdz));
        public static string beh() => DecodeString(nameof(beh));
        public static string beI() => DecodeString(nameof(beI));
        public static string bei() => DecodeString(nameof(bei));
        public static string beJ() => DecodeString(nameof(beJ));
        public static string bej() => DecodeString(nameof(bej));
        public static string beK() => DecodeString(nameof(beK));
        public static string bek() => DecodeString(nameof(bek));
        public static string beL() => DecodeString(nameof(beL));
        public static string bel() => DecodeString(nameof(bel));
        public static string beM() => DecodeString(nameof(beM));
        public static string bem() => DecodeString(nameof(bem));
        public static string beN() => DecodeString(nameof(beN));
        public static string ben() => DecodeString(nameof(ben));
        public static string beO() => DecodeString(nameof(beO));
        public static string beo() => DecodeString(nameof(beo));
        public static string beP() => DecodeString(nameof(beP));
        public static string BHy() => DecodeString(nameof(BHy));
        public static string Bpw() => DecodeString(nameof(Bpw));
        public static string BRQ() => DecodeString(nameof(BRQ));
        public static string bs() => DecodeString(nameof(bs));
        public static string ByL() => DecodeString(nameof(ByL));
        public static string Byw() => DecodeString(nameof(Byw));
        public static string CachedString792() => DecodeString(nameof(CachedString792));
        public static string dTF() => DecodeString(nameof(dTF));
        public static string dTf() => DecodeString(nameof(dTf));
        public static string dTG() => DecodeString(nameof(dTG));
        public static string dTg() => DecodeString(nameof(dTg));
        public static string dTH() => DecodeString(nameof(dTH));
        public static string dTh() => DecodeString(nameof(dTh));
        public static string dTI() => DecodeString(nameof(dTI));
        public static string dTi() => DecodeString(nameof(dTi));
        public static string dTJ() => DecodeString(nameof(dTJ));
        public static string dTj() => DecodeString(nameof(dTj));
        public static string dTK() => DecodeString(nameof(dTK));
        public static string lH() => DecodeString(nameof(lH));
        public static string XL() => DecodeString(nameof(XL));

        private static string DecodeString(string entry)
        {
            throw new NotSupportedException("The string data is not part of the sources (App.Resources.StringTable, entry " + entry + ").");
        }
    }
}
