/*
 * Builds the dative list of persons for a request sent to the recipient "по" each person, for
 * example "Направлен запрос в R по должнику". Its own GetMeasureText layout skips the empty
 * previewAbout and previewEnd. The list covers the debtor, current spouse, ex-spouses and
 * children.
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class UVMPersonMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewAbout => string.Empty;

        protected override string previewEnd => string.Empty;

        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;

            if (aboutWhoRequest.HasDebtor)
                measureText += "должнику";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // A comma follows the debtor when two or more persons follow.
                    if ((aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse) || aboutWhoRequest.HasChild)
                        measureText += ", ";
                    else if (aboutWhoRequest.HasCurrentSpouse || aboutWhoRequest.HasExSpouse)
                        measureText += " и ";
                }

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    // With both spouses present, no possessive is used. Debtor, a female current
                    // spouse and an ex-spouse give "должнику, супруге и бывшей супруге".
                    if (aboutWhoRequest.HasDebtor && !aboutWhoRequest.HasExSpouse)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(true, isSpouseMale, false, Padezh.Dative);
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    // The spouses are joined by " и ", or by ", " when a child still follows.
                    // Without a debtor this is the only joiner, so no "а также" appears.
                    if (aboutWhoRequest.HasCurrentSpouse)
                    {
                        if (!aboutWhoRequest.HasChild)
                            measureText += " и ";
                        else
                            measureText += ", ";
                    }

                    if (aboutWhoRequest.HasDebtor && !aboutWhoRequest.HasCurrentSpouse)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(false, isSpouseMale, aboutWhoRequest.HasMoreThenOneExSpouse,
                        Padezh.Dative);
                }
            }

            if (aboutWhoRequest.HasChild)
            {
                if (aboutWhoRequest.HasDebtor || aboutWhoRequest.HasSpouse)
                    measureText += " и ";

                measureText += aboutWhoRequest.MoreThenOneChild ? "детям" : "ребенку";
            }

            // Without a debtor, the genitive " должника" ends the list, as in "супруге должника".
            if (!aboutWhoRequest.HasDebtor)
                measureText += " должника";

            return measureText;
        }

        public override string GetMeasureText(string resipientName, AboutWhoRequest aboutWhoRequest,
            bool isSpouseMale = false)
        {
            // No previewEnd is appended here, so the text ends with the person list.
            return startText+ " в " + resipientName + " по " + GetAboutWhoText(aboutWhoRequest, isSpouseMale);
        }
    }
}
