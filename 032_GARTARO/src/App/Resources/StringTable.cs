using System;

// The hidden string table of the registry check (Reporting.ReportBuilder2, its Reporting.Records rows
// and RecordHelper.Rows): every accessor goes through DecodeString, which decodes nothing.
namespace App.Resources
{
    internal static class StringTable
    {
        public static string BAA() => DecodeString(nameof(BAA));
        public static string BAB() => DecodeString(nameof(BAB));
        public static string BAC() => DecodeString(nameof(BAC));
        public static string BAD() => DecodeString(nameof(BAD));
        public static string BAE() => DecodeString(nameof(BAE));
        public static string BAF() => DecodeString(nameof(BAF));
        public static string BAG() => DecodeString(nameof(BAG));
        public static string BAH() => DecodeString(nameof(BAH));
        public static string BAI() => DecodeString(nameof(BAI));
        public static string BAJ() => DecodeString(nameof(BAJ));
        public static string BAK() => DecodeString(nameof(BAK));
        public static string BAL() => DecodeString(nameof(BAL));
        public static string BAM() => DecodeString(nameof(BAM));
        public static string BAN() => DecodeString(nameof(BAN));
        public static string BAO() => DecodeString(nameof(BAO));
        public static string BAP() => DecodeString(nameof(BAP));
        public static string BAQ() => DecodeString(nameof(BAQ));
        public static string BAR() => DecodeString(nameof(BAR));
        public static string BAS() => DecodeString(nameof(BAS));
        public static string BAT() => DecodeString(nameof(BAT));
        public static string BAU() => DecodeString(nameof(BAU));
        public static string BAa() => DecodeString(nameof(BAa));
        public static string BAb() => DecodeString(nameof(BAb));
        public static string BAc() => DecodeString(nameof(BAc));
        public static string BAd() => DecodeString(nameof(BAd));
        public static string BAe() => DecodeString(nameof(BAe));
        public static string BAf() => DecodeString(nameof(BAf));
        public static string BAg() => DecodeString(nameof(BAg));
        public static string BAh() => DecodeString(nameof(BAh));
        public static string BAi() => DecodeString(nameof(BAi));
        public static string BAj() => DecodeString(nameof(BAj));
        public static string BAk() => DecodeString(nameof(BAk));
        public static string BAl() => DecodeString(nameof(BAl));
        public static string BAm() => DecodeString(nameof(BAm));
        public static string BAn() => DecodeString(nameof(BAn));
        public static string BAo() => DecodeString(nameof(BAo));
        public static string BAp() => DecodeString(nameof(BAp));
        public static string BAq() => DecodeString(nameof(BAq));
        public static string BAr() => DecodeString(nameof(BAr));
        public static string BAs() => DecodeString(nameof(BAs));
        public static string BAt() => DecodeString(nameof(BAt));
        public static string CW() => DecodeString(nameof(CW));
        public static string CachedString708() => DecodeString(nameof(CachedString708));
        public static string DateTimeFormat() => DecodeString(nameof(DateTimeFormat));
        public static string LocalText487() => DecodeString(nameof(LocalText487));
        public static string LocalText700() => DecodeString(nameof(LocalText700));
        public static string MoneyFormat() => DecodeString(nameof(MoneyFormat));
        public static string NumberFormat() => DecodeString(nameof(NumberFormat));
        public static string aFI() => DecodeString(nameof(aFI));
        public static string aHX() => DecodeString(nameof(aHX));
        public static string ao() => DecodeString(nameof(ao));
        public static string azL() => DecodeString(nameof(azL));
        public static string azM() => DecodeString(nameof(azM));
        public static string azN() => DecodeString(nameof(azN));
        public static string azO() => DecodeString(nameof(azO));
        public static string azP() => DecodeString(nameof(azP));
        public static string azQ() => DecodeString(nameof(azQ));
        public static string azS() => DecodeString(nameof(azS));
        public static string azT() => DecodeString(nameof(azT));
        public static string azU() => DecodeString(nameof(azU));
        public static string azV() => DecodeString(nameof(azV));
        public static string azW() => DecodeString(nameof(azW));
        public static string azX() => DecodeString(nameof(azX));
        public static string azY() => DecodeString(nameof(azY));
        public static string azZ() => DecodeString(nameof(azZ));
        public static string azl() => DecodeString(nameof(azl));
        public static string azm() => DecodeString(nameof(azm));
        public static string azn() => DecodeString(nameof(azn));
        public static string azo() => DecodeString(nameof(azo));
        public static string azp() => DecodeString(nameof(azp));
        public static string azq() => DecodeString(nameof(azq));
        public static string azr() => DecodeString(nameof(azr));
        public static string azs() => DecodeString(nameof(azs));
        public static string azt() => DecodeString(nameof(azt));
        public static string azu() => DecodeString(nameof(azu));
        public static string azv() => DecodeString(nameof(azv));
        public static string azw() => DecodeString(nameof(azw));
        public static string azx() => DecodeString(nameof(azx));
        public static string azy() => DecodeString(nameof(azy));
        public static string azz() => DecodeString(nameof(azz));
        public static string dEW() => DecodeString(nameof(dEW));
        public static string dEX() => DecodeString(nameof(dEX));
        public static string dEY() => DecodeString(nameof(dEY));
        public static string dEZ() => DecodeString(nameof(dEZ));
        public static string dEv() => DecodeString(nameof(dEv));
        public static string dEw() => DecodeString(nameof(dEw));
        public static string dEx() => DecodeString(nameof(dEx));
        public static string dEy() => DecodeString(nameof(dEy));
        public static string rA() => DecodeString(nameof(rA));
        public static string ra() => DecodeString(nameof(ra));
        public static string ss() => DecodeString(nameof(ss));
        public static string uE() => DecodeString(nameof(uE));

        private static string DecodeString(string entry)
        {
            throw new NotSupportedException("The string data is not part of the sources (App.Resources.StringTable, entry " + entry + ").");
        }
    }
}
