/*
 * Turns a set of ContinueReasonKP flags into Russian petition text asking to extend the procedure.
 * The protected override returns a fixed sentence for the exact cases Nothing, Custom alone,
 * ReleasePerformance alone and those two together. Otherwise it lists the selected reasons in one
 * sentence and appends separate paragraphs for ReleasePerformance and for Custom.
 * GetContinueReasonByFlags supplies the reason phrases in its own fixed order, not in the order
 * the user picked them.
 */
using GARTARO.Data.CS.ProcedureContinueReason.Base;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ProcedureContinueReason.Formulation
{
    public class KPContinueReasonCreator : BaseContinueReasonCreator<ContinueReasonKP>
    {

        /// <summary>
        /// Main sentence; {0} takes the joined reason phrases or the blank placeholder.
        /// </summary>
        private const string _notFullProcRusElse = "До настоящего времени не все мероприятия конкурсного производства, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены в связи с {0}.";
        /// <summary>
        /// Request sentence; {0} is the opener (_firstChar when the request stands alone,
        /// _afterChar when it follows other text) and {1} is the release phrase.
        /// </summary>
        private const string _notFullProcRus = "{0} заявлением прошу продлить срок конкурсного производства в связи с {1}.";
        /// <summary>
        /// Used when Custom is the only flag; {0} is the custom wording.
        /// </summary>
        private const string _notFullProcRusCustom = "До настоящего времени не все мероприятия процедуры конкурсного производства, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены, а именно: {0}.";
        /// <summary>
        /// Paragraph appended when Custom is combined with other flags.
        /// </summary>
        private const string _notFullProcRusCustomElse = "Кроме того, необходимость продления срока конкурсного производства обусловлена тем, что {0}.";

        private const string _wichAlso = ", а также в связи с ";
        private const string _firstChar = "Настоящим";
        private const string _afterChar = "Также настоящим";
        /// <summary>
        /// Underline blank put in place of any missing reason or custom wording.
        /// </summary>
        private const string _emptyTextReason = "____________________________________";

        private const string _checkLocationProblem = "возникновением трудностей по установлению местонахождения имущества должника и принадлежащих ему материальных ценностей";
        private const string _searchProperty = "необходимостью принятия мер, направленных на поиск, выявление и возврат имущества должника, находящегося у третьих лиц";


        private const string _needAuction = "необходимостью организации и проведения торгов по продаже имущества должника";
        private const string _needRepeatAuction = "необходимостью проведения повторных торгов по продаже имущества должника";
        private const string _needExtraTimeForAuction = "увеличением времени, необходимого для проведения оценки и организации торгов по продаже имущества должника в связи с его территориальной отдаленностью";

        private const string _challengingDeals = "наличием оснований для оспаривания сделок должника";
        private const string _subsidiaryConsider = "наличием оснований для привлечения контролирующих должника лиц к субсидиарной ответственности";

        private const string _notPayCreditors = "необходимостью завершения расчетов с кредиторами";
        private const string _releasePerformance = "подачей в Арбитражный суд ходатайства об освобождении конкурсного управляющего от исполнения возложенных на него обязанностей в деле о банкротстве";

        /// <summary>
        /// Exact comparisons come before HasFlag checks, so single-flag inputs return one sentence
        /// early. For CheckLocationProblem | NeedAuction | ChallengingDeals with the default
        /// separator, the result is the main sentence filled with "A, B, а также в связи с C",
        /// where A, B and C are those three phrases. With ReleasePerformance added, a blank line
        /// and the "Также настоящим" request follow. With Custom added, a blank line and the "Кроме
        /// того" paragraph come last.
        /// </summary>
        protected override string GetTextByContinueReason(ContinueReasonKP reason, string customFormulation = null, string separator = ", ")
        {

            if (reason == ContinueReasonKP.Nothing)
            {
                return String.Format(_notFullProcRusElse, _emptyTextReason);
            }

            string txt_reasons_text = string.Empty;
            if (reason == ContinueReasonKP.Custom)
            {
                return String.Format(_notFullProcRusCustom, string.IsNullOrWhiteSpace(customFormulation) ? _emptyTextReason : customFormulation);
            }
            if (reason.HasFlag(ContinueReasonKP.Custom))
            {
                // Prepared here but only attached at the very end, after the reason sentence and
                // the release request.
                txt_reasons_text = String.Format(_notFullProcRusCustomElse, string.IsNullOrWhiteSpace(customFormulation) ? _emptyTextReason : customFormulation);
            }

            string _txt_reasons_text2 = string.Empty;
            if (reason == ContinueReasonKP.ReleasePerformance)
            {
                return String.Format(_notFullProcRus, _firstChar, _releasePerformance);
            }
            // Release plus Custom with nothing else skips the reason sentence: the release
            // request, opened with "Настоящим", is followed directly by the custom paragraph.
            if (reason == (ContinueReasonKP.ReleasePerformance | ContinueReasonKP.Custom))
            {
                _txt_reasons_text2 = String.Format(_notFullProcRus, _firstChar, _releasePerformance);
                return _txt_reasons_text2 + Environment.NewLine + Environment.NewLine + txt_reasons_text;
            }

            if (reason.HasFlag(ContinueReasonKP.ReleasePerformance))
            {
                _txt_reasons_text2 = String.Format(_notFullProcRus, _afterChar, _releasePerformance);
            }

            List<string> reasonList = GetContinueReasonByFlags(reason);
            string _lastReasonWhichAsso = string.Empty;
            // Each phrase is a distinct constant, so Remove drops exactly the final entry; with a
            // single reason nothing is split off and no "а также" joiner appears.
            if (reasonList.Count > 1)
            {
                _lastReasonWhichAsso = reasonList.Last();
                reasonList.Remove(_lastReasonWhichAsso);
            }

            string reasonText = string.Join(separator, reasonList);
            if (!string.IsNullOrEmpty(_lastReasonWhichAsso))
            {
                reasonText = reasonText + _wichAlso + _lastReasonWhichAsso;
            }

            // When none of the listed flags is set, the blank placeholder fills the sentence.
            reasonText = String.Format(_notFullProcRusElse, string.IsNullOrEmpty(reasonText) ? _emptyTextReason : reasonText);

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
        /// Checks eight flags in a fixed order and returns the matching phrases; ReleasePerformance
        /// and Custom are handled by the caller instead.
        /// </summary>
        private List<string> GetContinueReasonByFlags(ContinueReasonKP reason)
        {
            List<string> reasonList = new List<string>();
            if (reason.HasFlag(ContinueReasonKP.CheckLocationProblem))
            {
                reasonList.Add(_checkLocationProblem);
            }
            if (reason.HasFlag(ContinueReasonKP.SearchProperty))
            {
                reasonList.Add(_searchProperty);
            }
            if (reason.HasFlag(ContinueReasonKP.NeedAuction))
            {
                reasonList.Add(_needAuction);
            }
            if (reason.HasFlag(ContinueReasonKP.NeedRepeatAuction))
            {
                reasonList.Add(_needRepeatAuction);
            }
            if (reason.HasFlag(ContinueReasonKP.NeedExtraTimeForAuction))
            {
                reasonList.Add(_needExtraTimeForAuction);
            }
            if (reason.HasFlag(ContinueReasonKP.ChallengingDeals))
            {
                reasonList.Add(_challengingDeals);
            }
            if (reason.HasFlag(ContinueReasonKP.SubsidiaryConsider))
            {
                reasonList.Add(_subsidiaryConsider);
            }
            if (reason.HasFlag(ContinueReasonKP.NotPayCreditors))
            {
                reasonList.Add(_notPayCreditors);
            }
            return reasonList;
        }
    }
}
