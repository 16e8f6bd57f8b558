/*
 * Gets its column registry from FormatResolver.ForType, using the target type of the parent host's
 * editor; that editor must be a TypeReference.
 */
using App.Adapters2;
using App.Import2;
using PersonalPropertyReports;

namespace App.Forms3
{
    public class ModelResolver : ResultsView
    {
        public override ModuleProvider GetMenuSource()
        {
            FormatResolver ab = FormatResolver.ForType((this.GetParentHost().Editor() as TypeReference).GetTargetType());
            return ab;
        }
    }
}
