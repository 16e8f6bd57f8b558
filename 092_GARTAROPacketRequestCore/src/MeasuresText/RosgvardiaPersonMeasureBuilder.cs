/*
 * Builds the genitive persons list for a request about weapons held by the debtor and spouses;
 * children are ignored. With recipient R and only the debtor, the text is "Направлен запрос об
 * имеющемся у должника оружии в R".
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class RosgvardiaPersonMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewAbout => "об имеющемся у";
        protected override string previewEnd => "оружии в";
        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;

            if (aboutWhoRequest.HasDebtor)
                measureText += "должника";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // Debtor with both spouses (female) gives "должника, его супруги и бывшей
                    // супруги", because the possessive appears only before the first spouse.
                    if (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse)
                        measureText += ", ";
                    else if (aboutWhoRequest.HasCurrentSpouse || aboutWhoRequest.HasExSpouse)
                        measureText += " и ";
                }

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    if (aboutWhoRequest.HasDebtor)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(true, isSpouseMale, false, Padezh.Genitive);
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    // Without a debtor, the ex-spouse is introduced by ", а также у ".
                    if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasCurrentSpouse)
                        measureText += " и ";
                    else if (aboutWhoRequest.HasCurrentSpouse) measureText += ", а также у ";

                    if (aboutWhoRequest.HasDebtor && !aboutWhoRequest.HasCurrentSpouse)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(false, isSpouseMale, aboutWhoRequest.HasMoreThenOneExSpouse,
                        Padezh.Genitive);
                }

                // The " должника" suffix sits inside the spouse branch, so with no debtor and no
                // spouse the list is empty.
                if (!aboutWhoRequest.HasDebtor)
                    measureText += " должника";
            }

            return measureText;
        }
    }
}
