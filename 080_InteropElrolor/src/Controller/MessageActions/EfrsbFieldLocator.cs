using System.Collections.Generic;
using System.Linq;

namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Describes how to find one field on a web form: by label, by label plus a known value in the
    /// field, or by CSS selectors tried in list order. Block settings narrow any of these to one
    /// repeated parent block.
    /// </summary>
    public class EfrsbFieldLocator
    {
        /// <summary>
        /// Label text to find (e.g., "Кем выдано:").
        /// </summary>
        public string LabelText { get; set; }

        /// <summary>
        /// Optional. Known value text in the target field (e.g., "Управление № 77 ФМС России").
        /// </summary>
        public string TargetText { get; set; }

        /// <summary>
        /// Fallback CSS selectors in priority order (e.g., if Label is missing or ambiguous).
        /// </summary>
        public List<string> FallbackSelectors { get; set; } = new List<string>();

        /// <summary>
        /// Optional CSS selector for a parent block (e.g., ".table-row"). Use with BlockIndex to isolate searches.
        /// </summary>
        public string BlockSelector { get; set; }

        /// <summary>
        /// Optional zero-based index of the parent block (e.g., 1 for the second person in a list).
        /// </summary>
        public int? BlockIndex { get; set; }

        // --- Static Factory Methods ---

        public static EfrsbFieldLocator ByLabel(string labelText) =>
            new EfrsbFieldLocator { LabelText = labelText };

        /// <summary>
        /// A null selectors array becomes an empty list, so locators built by these factories
        /// always have a non-null FallbackSelectors.
        /// </summary>
        public static EfrsbFieldLocator BySelectors(params string[] selectors) =>
            new EfrsbFieldLocator { FallbackSelectors = selectors?.ToList() ?? new List<string>() };

        public static EfrsbFieldLocator ByLabelOrSelectors(string labelText, params string[] selectors) =>
            new EfrsbFieldLocator
            {
                LabelText = labelText,
                FallbackSelectors = selectors?.ToList() ?? new List<string>()
            };

        public static EfrsbFieldLocator ByLabelAndTextOrSelectors(string labelText, string targetText, params string[] selectors) =>
            new EfrsbFieldLocator
            {
                LabelText = labelText,
                TargetText = targetText,
                FallbackSelectors = selectors?.ToList() ?? new List<string>()
            };

        /// <summary>
        /// BlockIndex is zero-based, so 1 selects the second block that matches blockSelector.
        /// </summary>
        public static EfrsbFieldLocator InBlock(string blockSelector, int blockIndex, string labelText, params string[] selectors) =>
            new EfrsbFieldLocator
            {
                BlockSelector = blockSelector,
                BlockIndex = blockIndex,
                LabelText = labelText,
                FallbackSelectors = selectors?.ToList() ?? new List<string>()
            };

        /// <summary>
        /// A missing BlockIndex prints as empty brackets, e.g. "Block='.table-row[]'".
        /// </summary>
        public override string ToString() =>
            $"Label='{LabelText}', Target='{TargetText}', Block='{BlockSelector}[{BlockIndex}]', Fallbacks=[{string.Join(", ", FallbackSelectors)}]";
    }
}
