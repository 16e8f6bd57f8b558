/*
 * Copies the exclusion date and number from one exclusion-info object onto another, overwriting
 * both target values.
 */
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Egr
{
    internal class EGRExclusionInfoUtils
    {
        internal static void CopyFromTo(IEGRExclusionInfo from, IEGRExclusionInfo to)
        {
            to.ExclusionDate = from.ExclusionDate;
            to.ExclusionNumber = from.ExclusionNumber;
        }
    }
}
