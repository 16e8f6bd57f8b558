/*
 * Serves as the base for builders that assemble a measure sentence from a fixed opening, a
 * per-type lead-in, the person list produced by the subclass, a per-type ending and the recipient
 * name. Subclasses supply previewAbout, previewEnd and GetAboutWhoText, and use GetSpouseText to
 * decline the spouse words. Some subclasses override GetMeasureText and arrange the parts in their
 * own order.
 */
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;
using GARTARO.PacketRequest.Core.Interfaces;

namespace GARTARO.PacketRequest.Core.MeasuresText
{
    public abstract class PersonPacketRequestMeasureBuilderBase : IPacketRequestMeasureBuilder
    {
        protected abstract string previewAbout { get; }
        protected abstract string previewEnd { get; }
        protected abstract string GetAboutWhoText(AboutWhoRequest aboutWhoRequest, bool isSpouseMale);
        /// <summary>
        /// This opening is overridable and shared by default; the UVM builder also uses it in its
        /// own layout.
        /// </summary>
        protected virtual string startText => "Направлен запрос";

        /// <summary>
        /// Returns the spouse noun in the requested gender and case, prefixed with the matching
        /// form of "бывший" for ex-spouses. For example, Genitive with isCurrent false and isMale
        /// false gives "бывшей супруги".
        /// </summary>
        protected string GetSpouseText(bool isCurrent, bool isMale, bool isManyExSpouses = false,
            Padezh padezh = Padezh.Genitive)
        {
            var resultText = "супруг";
            switch (padezh)
            {
                // Plural ex-spouses return one fixed phrase per case and ignore isCurrent and
                // isMale.
                case Padezh.Nominative:
                    if (isManyExSpouses)
                        return "бывшие супруги";
                    resultText = isMale ? "супруг" : "супруга";
                    if (!isCurrent)
                        resultText = (isMale ? "бывший " : "бывшая ") + resultText;
                    break;
                case Padezh.Genitive:
                    if (isManyExSpouses)
                        return "бывших супругов";
                    resultText = isMale ? "супруга" : "супруги";
                    if (!isCurrent)
                        resultText = (isMale ? "бывшего " : "бывшей ") + resultText;
                    break;
                case Padezh.Ablative:
                    if (isManyExSpouses)
                        return "бывшими супругами";
                    resultText = isMale ? "супругом" : "супругой";
                    if (!isCurrent)
                        resultText = (isMale ? "бывшим " : "бывшей ") + resultText;
                    break;
                case Padezh.Dative:
                    if (isManyExSpouses)
                        return "бывшим супругам";
                    resultText = isMale ? "супругу" : "супруге";
                    if (!isCurrent)
                        resultText = (isMale ? "бывшему " : "бывшей ") + resultText;
                    break;
                case Padezh.PrepositionalNoPreposition:
                    if (isManyExSpouses)
                        return "бывших супругах";
                    resultText = isMale ? "супруге" : "супруге";
                    if (!isCurrent)
                        resultText = (isMale ? "бывшем " : "бывшей ") + resultText;
                    break;
                case Padezh.Accusative:
                    if (isManyExSpouses)
                        return "бывших супругов";
                    resultText = isMale ? "супруга" : "супругу";
                    if (!isCurrent)
                        resultText = (isMale ? "бывшего " : "бывшую ") + resultText;
                    break;
            }

            // A padezh not handled above keeps the initial value "супруг".
            return resultText;
        }


        public virtual string GetMeasureText(string resipientName, AboutWhoRequest aboutWhoRequest,
            bool isSpouseMale = false)
        {
            // Every part is joined with one space even when it is empty, so an empty part yields
            // two adjacent spaces.
            return startText + " " + previewAbout + " " + GetAboutWhoText(aboutWhoRequest, isSpouseMale) + " " +
                   previewEnd + " " +
                   resipientName;
        }
    }
}
