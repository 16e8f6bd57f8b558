/*
 * Copies state-registration data between records: one overload moves the certificate date,
 * registrator, number and series, and the other moves the exclusion date and number.
 */
namespace GALRIRIX.Economic.Subjects
{
    class RegistrationInfoUtil
    {
        public static void CopyFromTo(IEGRSertificateInfo srcEgr, IEGRSertificateInfo dstEgr)
        {
            dstEgr.Date = srcEgr.Date;
            dstEgr.Registrator = srcEgr.Registrator;
            dstEgr.Number = srcEgr.Number;
            dstEgr.Series = srcEgr.Series;
        }

        public static void CopyFromTo(IEGRExclusionInfo srcEgr, IEGRExclusionInfo dstEgr)
        {
            dstEgr.ExclusionDate = srcEgr.ExclusionDate;
            dstEgr.ExclusionNumber = srcEgr.ExclusionNumber;
        }
    }
}
