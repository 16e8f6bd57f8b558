/*
 * Copies series, number, issue date and issuing authority from one passport record into another,
 * field by field.
 */
namespace GALRIRIX.Economic.Subjects {
    internal class PassportUtil {
        public static void CopyFromTo(INaturalPersonPassportInfo from, INaturalPersonPassportInfo to) {
            to.Series = from.Series;
            to.Number = from.Number;
            to.DateOfIssuance = from.DateOfIssuance;
            to.WhoIssued = from.WhoIssued;
        }
    }
}
