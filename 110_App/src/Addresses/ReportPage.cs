/*
 * A COM-visible report control that resolves one field of a report page. Render upper-cases the
 * field key in pdcs.C and matches it against groups of StringTable entries. Each group maps to a
 * method that produces the field's text. The text is written into the flag table through uow.A,
 * and Bd() is called afterwards. A key that matches no group is passed unchanged to the base
 * control's Render, which then does all the work.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Reporting2;
using App.Resources;

namespace Addresses
{
   
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class ReportPage : ReportControl
    {
        /// <summary>
        /// The base receives AppConfig.ComponentGuid01 first, and VisResultID ahead of
        /// DataContractID, which is not the order the parameters are declared in.
        /// </summary>
        public ReportPage(
            Guid CaseID
            , Guid UIID
            , Guid DataContractID
            , Guid VisResultID
            , Guid SourceTableGCRecord
            )
            : base(AppConfig.ComponentGuid01, CaseID, UIID, VisResultID, DataContractID, SourceTableGCRecord )
        {
          
        }

        protected override void Render(
     Guid pIDBrObject,
     global::CreditorRegistry.InternalDataSet.FlagTable uow,
     global::CreditorRegistry.w.ewv pdcs)
        {
            string strLocalValue = string.Empty;
            // The key and the property name hold the same upper-cased text: one is used for
            // matching and the other is handed to the handler. A null pdcs.C makes ToUpper throw
            // before any matching happens.
            string strLocalPropertyName = pdcs.C.ToUpper();
            string strLocalKey = pdcs.C.ToUpper();

            if (IsOneOf(strLocalKey,
                StringTable.dWB(), StringTable.dWb(), StringTable.dWC(), StringTable.dWc(),
                StringTable.dWD(), StringTable.dWd(), StringTable.dWE(), StringTable.dWe(),
                StringTable.dWF(), StringTable.dWf(), StringTable.dWG(), StringTable.dWg()))
            {
                strLocalValue = this.Sku(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey, StringTable.bZP()))
            {
                // Reads the entry at index ag - 1 of Name().A and converts its c member to text.
                // No property name is passed here.
                strLocalValue = Conversions.ToString(this.Name().A[this.Name().A.ag - 1].c);
            }
            else if (IsOneOf(strLocalKey,
                StringTable.EUu(), StringTable.EUV(), StringTable.EUv(), StringTable.EUW(),
                StringTable.EUw(), StringTable.EUX(), StringTable.EUx(), StringTable.EUY(),
                StringTable.EUy(), StringTable.EUZ(), StringTable.EUz(), StringTable.EuA(),
                StringTable.Eua(), StringTable.EuB(), StringTable.Eub(), StringTable.EuC()))
            {
                strLocalValue = this.Name(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey,
                StringTable.Euc(), StringTable.EuD(), StringTable.Eud(), StringTable.EuE()))
            {
                strLocalValue = this.RenderLegend(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey,
                StringTable.Eue(), StringTable.EuF(), StringTable.Euf(), StringTable.EuG()))
            {
                strLocalValue = this.Category(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey, StringTable.Eug(), StringTable.EuH()))
            {
                strLocalValue = this.RenderTotals(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey, StringTable.Euh(), StringTable.EuI(), StringTable.Eui()))
            {
                strLocalValue = this.RenderAxisBlock(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey,
                StringTable.EuJ(), StringTable.Euj(), StringTable.EuK(), StringTable.Euk()))
            {
                strLocalValue = this.RenderDetailBlock(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey,
                StringTable.EuL(), StringTable.Eul(), StringTable.EuM(),
                StringTable.Eum(), StringTable.EuN(), StringTable.Eun()))
            {
                strLocalValue = this.RenderChartBlock(strLocalPropertyName);
            }
            else if (IsOneOf(strLocalKey, StringTable.EuO()))
            {
                // This handler is the only one that is not given the property name.
                strLocalValue = this.Supplier();
            }
            else
            {
                // The return skips both the uow.A write and Bd(), so an unrecognised key leaves
                // all output to the base implementation.
                base.Render(pIDBrObject, uow, pdcs);
                return;
            }

            // Only reached after a branch has assigned strLocalValue. Every other argument is
            // copied from pdcs, and the flag is always true.
            uow.A(pIDBrObject, pdcs.b, pdcs.C,
                pdcs.a,
                pdcs.B,
             strLocalValue,
                pdcs.c, true, pdcs.E);

            Bd();

        }

        /// <summary>
        /// Array.IndexOf uses default string equality, which is ordinal and case-sensitive. A key
        /// therefore matches only an entry that is exactly equal to it, and an empty list returns
        /// false.
        /// </summary>
        private static bool IsOneOf(string pstrKey, params string[] pstrKeys)
        {
            return Array.IndexOf(pstrKeys, pstrKey) >= 0;
        }
    }
}
