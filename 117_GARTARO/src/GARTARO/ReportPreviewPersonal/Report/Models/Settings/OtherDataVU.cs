/*
 * Settings type with no section flags, so it carries no switches.
 */
using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report.Models.Settings
{
    public class OtherDataVU : IOtherData
    {
    }
}
