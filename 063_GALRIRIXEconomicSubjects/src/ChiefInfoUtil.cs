/*
 * Copies a chief's three name parts, position and document base from one existing record into
 * another.
 */
namespace GALRIRIX.Economic.Subjects {
    class ChiefInfoUtil {
        public static void CopyFromTo(IChiefInfo from, IChiefInfo to) {
            to.FirstName = from.FirstName;
            to.LastName = from.LastName;
            to.MiddleName = from.MiddleName;
            to.Position = from.Position;
            to.DocumentBase = from.DocumentBase;
        }
    }
}
