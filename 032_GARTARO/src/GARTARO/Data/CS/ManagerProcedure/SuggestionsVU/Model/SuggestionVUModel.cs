/*
 * Plain data holder for one suggestion, passed between the dialog, its page as JSON, and the
 * controller. The properties only read and write their backing fields, with no checks, so
 * SuggestionText may be null.
 */
using System;

namespace GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Model
{
    public class SuggestionVUModel
    {
        /// <summary> <see cref="SuggestionId"/> </summary>
        private Guid _suggestionId;

        /// <summary> <see cref="SuggestionText"/> </summary>
        private string _suggestionText;

        /// <summary> <see cref="IsCustom"/> </summary>
        private bool _isCustom;

        public Guid SuggestionId
        {
            get { return _suggestionId; }
            set { _suggestionId = value; }
        }

        public string SuggestionText
        {
            get { return _suggestionText; }
            set { _suggestionText = value; }
        }

        public bool IsCustom
        {
            get { return _isCustom; }
            set { _isCustom = value; }
        }
    }
}
