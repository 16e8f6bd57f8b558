/*
 * Copies the date, registrator, number and series from one certificate-info object onto another,
 * overwriting all four target values.
 */
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Egr
{
    internal class EGRSertificateInfoUtils
    {
        internal static void CopyFromTo(IEGRSertificateInfo from, IEGRSertificateInfo to)
        {
            to.Date = from.Date;
            to.Registrator = from.Registrator;
            to.Number = from.Number;
            to.Series = from.Series;
        }
    }
}
