/*
 * Builds Russian petition text for extending a citizen's property-sale procedure from a set of
 * ContinueReasonRI flags. It has the same layout as the KP creator: early returns for Nothing, for
 * Custom alone, for ReleasePerformance alone and for those two together. Otherwise it writes one
 * sentence listing the selected reasons, followed by optional paragraphs for ReleasePerformance
 * and Custom, each separated by a blank line. The phrases come from GetContinueReasonByFlags in
 * the order it checks them.
 */
using GARTARO.Data.CS.ProcedureContinueReason.Base;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ProcedureContinueReason.Formulation
{
    public class RIContinueReasonCreator : BaseContinueReasonCreator<ContinueReasonRI>
    {
        /// <summary>
        /// {0} receives the joined phrases or, when none apply, the underline placeholder.
        /// </summary>
        private const string _notFullProcRusElse = "До настоящего времени не все мероприятия процедуры реализации имущества гражданина, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены в связи с {0}.";
        /// <summary>
        /// {0} opens the request: "Настоящим" when the request is the whole text, "Также настоящим"
        /// when it follows the reason sentence.
        /// </summary>
        private const string _notFullProcRus = "{0} заявлением прошу продлить срок процедуры реализации имущества гражданина в связи с {1}.";
        private const string _notFullProcRusCustom = "До настоящего времени не все мероприятия процедуры реализации имущества гражданина, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены, а именно: {0}.";
        /// <summary>
        /// Used only as a trailing paragraph when Custom appears alongside other flags.
        /// </summary>
        private const string _notFullProcRusCustomElse = "Кроме того, необходимость продления срока процедуры реализации имущества гражданина обусловлена тем, что {0}.";

        /// <summary>
        /// Joins the last phrase to the rest, taking the place of the separator before it.
        /// </summary>
        private const string _wichAlso = ", а также в связи с ";
        private const string _firstChar = "Настоящим";
        private const string _afterChar = "Также настоящим";
        private const string _emptyTextReason = "____________________________________";

        private const string _noResponse = "непредоставлением государственными органами всех ответов на запросы финансового управляющего";


        private const string _measuresForSearchProperty = "необходимостью проведения мероприятий по розыску имущества";
        private const string _accessProperty = "необходимостью проведения оценки имущества должника";
        private const string _divisionAcquiredProperty = "необходимостью рассмотрения дела о разделе совместно нажитого имущества";

        private const string _realizationProperty = "необходимостью завершения мероприятий по реализации выявленного имущества должника";

        private const string _impossibleAnalyzeDeals = "невозможностью проведения анализа сделок должника на момент подачи настоящего Ходатайства";
        private const string _challengingDeals = "наличием оснований для оспаривания сделок должника";

        /// <summary>
        /// This phrase ends with its own underline blank.
        /// </summary>
        private const string _creditorsMeeting = "необходимостью проведения собрания кредиторов, назначенного на ___________";
        private const string _claimNotConsidered = "необходимостью рассмотрения заявленного кредитором требования";

        private const string _notPayCreditors = "необходимостью завершения расчетов с кредиторами";
        private const string _releasePerformance = "подачей в Арбитражный суд ходатайства об освобождении финансового управляющего от исполнения возложенных на него обязанностей в деле о банкротстве";

        /// <summary>
        /// Trace for NoResponse | AccessProperty | Custom with customFormulation "X": the custom
        /// paragraph is prepared first, and the list holds two phrases. The result is the main
        /// sentence filled with "&lt;first phrase&gt;, а также в связи с &lt;second phrase&gt;",
        /// then a blank line, then the "Кроме того ... обусловлена тем, что X." paragraph. A custom
        /// wording that is null or whitespace becomes the underline placeholder.
        /// </summary>
        protected override string GetTextByContinueReason(ContinueReasonRI reason, string customFormulation = null, string separator = ", ")
        {
            if (reason == ContinueReasonRI.Nothing)
            {
                return String.Format(_notFullProcRusElse, _emptyTextReason);
            }

            string txt_reasons_text = string.Empty;
            // Custom alone ignores every other part and returns one sentence with the custom
            // wording.
            if (reason == ContinueReasonRI.Custom)
            {
                return String.Format(_notFullProcRusCustom, string.IsNullOrWhiteSpace(customFormulation) ? _emptyTextReason : customFormulation);
            }
            if (reason.HasFlag(ContinueReasonRI.Custom))
            {
                txt_reasons_text = String.Format(_notFullProcRusCustomElse, string.IsNullOrWhiteSpace(customFormulation) ? _emptyTextReason : customFormulation);
            }

            string _txt_reasons_text2 = string.Empty;
            if (reason == ContinueReasonRI.ReleasePerformance)
            {
                return String.Format(_notFullProcRus, _firstChar, _releasePerformance);
            }
            // Exact match for these two flags together; the request opens with "Настоящим" because
            // no reason sentence comes before it.
            if (reason == (ContinueReasonRI.ReleasePerformance | ContinueReasonRI.Custom))
            {
                _txt_reasons_text2 = String.Format(_notFullProcRus, _firstChar, _releasePerformance);
                return _txt_reasons_text2 + Environment.NewLine + Environment.NewLine + txt_reasons_text;
            }

            // When other flags are present, the release request becomes a second paragraph and
            // opens with "Также настоящим".
            if (reason.HasFlag(ContinueReasonRI.ReleasePerformance))
            {
                _txt_reasons_text2 = String.Format(_notFullProcRus, _afterChar, _releasePerformance);
            }
            List<string> reasonList = GetContinueReasonByFlags(reason);
            string _lastReasonWhichAsso = string.Empty;
            // The last phrase is split off only when there are at least two, so a single reason
            // never gets the "а также" joiner.
            if (reasonList.Count > 1)
            {
                _lastReasonWhichAsso = reasonList.Last();
                reasonList.Remove(_lastReasonWhichAsso);
            }

            // The separator joins all but the last phrase; passing "; " gives "A; B, а также в
            // связи с C".
            string reasonText = string.Join(separator, reasonList);
            if (!string.IsNullOrEmpty(_lastReasonWhichAsso))
            {
                reasonText = reasonText + _wichAlso + _lastReasonWhichAsso;
            }

            reasonText = String.Format(_notFullProcRusElse, string.IsNullOrEmpty(reasonText) ? _emptyTextReason : reasonText);

            // Paragraph order is fixed: reasons first, then the release request, then the custom
            // text.
            if (!string.IsNullOrEmpty(_txt_reasons_text2))
            {
                reasonText = reasonText + Environment.NewLine + Environment.NewLine + _txt_reasons_text2;
            }

            if (!string.IsNullOrEmpty(txt_reasons_text))
            {
                reasonText = reasonText + Environment.NewLine + Environment.NewLine + txt_reasons_text;
            }

            return reasonText;
        }

        /// <summary>
        /// Tests ten flags in order, and each one that is set adds its phrase; ReleasePerformance
        /// and Custom are left to the caller.
        /// </summary>
        private List<string> GetContinueReasonByFlags(ContinueReasonRI reason)
        {
            List<string> reasonList = new List<string>();
            if (reason.HasFlag(ContinueReasonRI.NoResponse))
            {
                reasonList.Add(_noResponse);
            }
            if (reason.HasFlag(ContinueReasonRI.MeasuresForSearchProperty))
            {
                reasonList.Add(_measuresForSearchProperty);
            }
            if (reason.HasFlag(ContinueReasonRI.AccessProperty))
            {
                reasonList.Add(_accessProperty);
            }
            if (reason.HasFlag(ContinueReasonRI.DivisionAcquiredProperty))
            {
                reasonList.Add(_divisionAcquiredProperty);
            }
            if (reason.HasFlag(ContinueReasonRI.RealizationProperty))
            {
                reasonList.Add(_realizationProperty);
            }
            if (reason.HasFlag(ContinueReasonRI.ImpossibleAnalyzeDeals))
            {
                reasonList.Add(_impossibleAnalyzeDeals);
            }
            if (reason.HasFlag(ContinueReasonRI.ChallengingDeals))
            {
                reasonList.Add(_challengingDeals);
            }
            if (reason.HasFlag(ContinueReasonRI.CreditorsMeeting))
            {
                reasonList.Add(_creditorsMeeting);
            }
            if (reason.HasFlag(ContinueReasonRI.ClaimNotConsidered))
            {
                reasonList.Add(_claimNotConsidered);
            }
            if (reason.HasFlag(ContinueReasonRI.NotPayCreditors))
            {
                reasonList.Add(_notPayCreditors);
            }
            return reasonList;
        }

    }
}
