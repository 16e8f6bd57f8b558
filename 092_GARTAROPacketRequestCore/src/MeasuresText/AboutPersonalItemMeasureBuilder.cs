/*
 * Builds the genitive list of persons (debtor, current spouse, ex-spouses, children) for a request
 * about property and places it between the base class's fixed phrases. With recipient R and only
 * the debtor flag set, the full text is "Направлен запрос об имеющемся имуществе должника в R".
 * Separators depend on which persons follow, so the list reads as "A, B и C" or "A и B".
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class AboutPersonalItemMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewAbout => "об имеющемся имуществе";
        protected override string previewEnd => "в";
        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;

            if (aboutWhoRequest.HasDebtor)
                measureText += "должника";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // A comma is used when at least two more persons follow the debtor. For
                    // example, debtor, a female current spouse and one child give "должника, его
                    // супруги и ребенка".
                    if ((aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse) || aboutWhoRequest.HasChild)
                        measureText += ", ";
                    else if (aboutWhoRequest.HasCurrentSpouse || aboutWhoRequest.HasExSpouse)
                        measureText += " и ";
                }

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    // isSpouseMale picks the possessive: "ee" when the spouse is male, "его"
                    // otherwise.
                    if (aboutWhoRequest.HasDebtor)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(true, isSpouseMale, false, Padezh.Genitive);
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    // With a current spouse listed, the ex-spouse is joined by " и " unless a
                    // child still follows, in which case a comma is used. Without a debtor, the
                    // joiner becomes ", а также у ", giving "супруги, а также у бывшей супруги
                    // должника".
                    if (aboutWhoRequest.HasCurrentSpouse)
                    {
                        if (!aboutWhoRequest.HasChild)
                        {
                            if (aboutWhoRequest.HasDebtor)
                                measureText += " и ";
                            else
                                measureText += ", а также у ";
                        }
                        else
                        {
                            measureText += ", ";
                        }

                    }

                    // The possessive goes before the ex-spouse only when the ex-spouse is the
                    // first spouse after the debtor.
                    if (aboutWhoRequest.HasDebtor && !aboutWhoRequest.HasCurrentSpouse)
                        measureText += isSpouseMale ? "ee " : "его ";

                    measureText += GetSpouseText(false, isSpouseMale, aboutWhoRequest.HasMoreThenOneExSpouse,
                        Padezh.Genitive);
                }
            }

            if (aboutWhoRequest.HasChild)
            {
                if (aboutWhoRequest.HasDebtor || aboutWhoRequest.HasSpouse)
                    measureText += " и ";

                measureText += aboutWhoRequest.MoreThenOneChild ? "детей" : "ребенка";
            }

            // Without a debtor, the list ends with " должника" so that each person named is tied
            // to the debtor.
            if (!aboutWhoRequest.HasDebtor)
                measureText += " должника";

            return measureText;
        }
    }
}
