/*
 * Builds the genitive list of the debtor and spouses for a request about exclusive
 * intellectual-property rights; children are not included. With only the debtor and recipient R,
 * the text is "Направлен запрос об имеющихся у должника исключительных правах … в R".
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class RospatentPersonMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewAbout => "об имеющихся у";
        protected override string previewEnd => "исключительных правах на результаты интеллектуальной деятельности и приравненных к ним средствах индивидуализации в";
        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;

            if (aboutWhoRequest.HasDebtor)
                measureText += "должника";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // Separators carry a leading space. Debtor with both female spouses traces as
                    // "должника" + "," + " его супруги" + " и" + " его бывшей супруги".
                    if (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse)
                        measureText += ",";
                    else 
                        measureText += " и";
                }
                    

                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    if (aboutWhoRequest.HasDebtor )
                        measureText += isSpouseMale ? " ee " : " его ";

                    measureText += GetSpouseText(true, isSpouseMale, false, Padezh.Genitive);
                    // Without a debtor, each spouse is followed by " должника".
                    if (!aboutWhoRequest.HasDebtor)
                        measureText += " должника";
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasCurrentSpouse)
                        measureText += " и";
                    else if (aboutWhoRequest.HasCurrentSpouse)
                        measureText += ", а также у";

                    // Unlike the weapons wording, the possessive is repeated before the ex-spouse
                    // whenever a debtor is present.
                    if (aboutWhoRequest.HasDebtor)
                        measureText += isSpouseMale ? " ee " : " его ";

                    measureText += GetSpouseText(false, isSpouseMale, aboutWhoRequest.HasMoreThenOneExSpouse,
                        Padezh.Genitive);

                    if (!aboutWhoRequest.HasDebtor)
                        measureText += " должника";
                }
            }

            return measureText;
        }
    }
}
