/*
 * Column resolver for summary reports that always returns the shared SummaryResolver instance.
 */
using App.Import2;
using PersonalPropertyReports;

namespace App.Forms3
{
    public class SummaryFactory : ResultsView
    {
        public override ModuleProvider GetMenuSource()
        {
            ModuleProvider ab = SummaryResolver.GetRegistry();
            return ab;
        }
    }
}
