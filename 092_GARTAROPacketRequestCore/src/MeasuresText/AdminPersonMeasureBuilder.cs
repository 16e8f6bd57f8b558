/*
 * Builds the genitive persons list for a request about lease agreements concluded for the debtor
 * and spouses; children are not included. With recipient R, the debtor and a female current spouse
 * give "Направлен запрос о заключенных в отношении должника и его супруги договорах аренды
 * имущества в R". Separators here carry a leading space rather than a trailing one.
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class AdminPersonMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewEnd => "договорах аренды имущества в";
        protected override string previewAbout => "о заключенных в отношении";
       

        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;

            if (aboutWhoRequest.HasDebtor)
                measureText += "должника";

            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasDebtor)
                {
                    // Debtor, current spouse and ex-spouse (female) trace as "должника" + "," + "
                    // его супруги" + " и" + " его бывшей супруги".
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
                    // Without a debtor, each spouse entry is followed by " должника".
                    if (!aboutWhoRequest.HasDebtor)
                        measureText += " должника";
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    if (aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasDebtor)
                        measureText += " и";

                    if (aboutWhoRequest.HasDebtor)
                        measureText += isSpouseMale ? " ee " : " его ";
                    else if (aboutWhoRequest.HasCurrentSpouse)
                        measureText += ", а также в отношении ";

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
