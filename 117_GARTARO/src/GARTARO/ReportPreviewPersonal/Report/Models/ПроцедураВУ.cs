/*
 * Declares an empty class with no members, so it carries no data.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураВУ
    {
        
    }
}
