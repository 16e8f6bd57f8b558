/*
 * Copies INN and the OKFS, OKOPF, OKPO and OKVED codes between two tax-info records; KPP and OGRN
 * are not included.
 */
namespace GALRIRIX.Economic.Subjects {
    class RussianTaxInfoUtil {
        public static void CopyFromTo(IRussianTaxInfo fromInn, IRussianTaxInfo toInn) {
            toInn.INN = fromInn.INN;
            toInn.OKFS = fromInn.OKFS;
            toInn.OKOPF = fromInn.OKOPF;
            toInn.OKPO = fromInn.OKPO;
            toInn.OKVED = fromInn.OKVED;
        }
    }
}
