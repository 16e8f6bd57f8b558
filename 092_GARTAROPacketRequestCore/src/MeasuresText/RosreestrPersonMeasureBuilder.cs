/*
 * Builds the notification text asking that transfer of ownership of the debtor's real estate not
 * be registered without the financial manager's consent, naming the debtor together with each
 * spouse. The recipient comes first, as in "В R направлено уведомление …", and previewEnd plays no
 * part in this layout.
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public class RosreestrPersonMeasureBuilder : PersonPacketRequestMeasureBuilderBase
    {
        protected override string previewAbout =>
            "направлено уведомление с просьбой не производить без согласия финансового управляющего должника государственную регистрацию перехода права собственности на недвижимое имущество должника, в том числе находящееся в совместной собственности";

        protected override string previewEnd => string.Empty;

        protected override string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale)
        {
            string measureText = string.Empty;
            // HasDebtor and HasChild are not read, and each spouse entry always starts with
            // "должника". With no spouse, the list is empty.
            if (aboutWhoRequest.HasSpouse)
            {
                if (aboutWhoRequest.HasCurrentSpouse)
                {
                    measureText += "должника";
                    measureText += isSpouseMale ? " и ee " : " и его ";
                    measureText += GetSpouseText(true, isSpouseMale, false, Padezh.Genitive);
                }

                if (aboutWhoRequest.HasExSpouse)
                {
                    // Both spouses (female) give "должника и его супруги, а также должника и его
                    // бывшей супруги".
                    if (aboutWhoRequest.HasCurrentSpouse)
                        measureText += ", а также ";
                    measureText += "должника";
                    measureText += isSpouseMale ? " и ee " : " и его ";
                    measureText += GetSpouseText(false, isSpouseMale, aboutWhoRequest.HasMoreThenOneExSpouse,
                        Padezh.Genitive);
                }
            }

            return measureText;
        }


        public override string GetMeasureText(string resipientName, AboutWhoRequest aboutWhoRequest,
            bool isSpouseMale = false)
        {
            return "В " + resipientName + " " + previewAbout + " " +
                   GetAboutWhoText(aboutWhoRequest, isSpouseMale);
        }
    }
}
