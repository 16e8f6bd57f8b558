/*
 * Decides whether the page's own context menu may open for an element. Only enabled textarea
 * elements and input elements whose type is text qualify; a null element or any other tag gets no
 * menu.
 */
using System.Windows.Forms;

namespace OBVEVO.WebForms.Helpers
{
    public static class ContextMenuHelper
    {
        /// <summary>
        /// Если контекстное меню доступно для этого элемента
        /// </summary>
        public static bool IsHtmlElementContextMenuAvailable(HtmlElement element)
        {
            if (element == null)
                return false;

            var tagName = !string.IsNullOrEmpty(element.TagName) ? element.TagName : string.Empty;

            if ((!StrEquals(tagName, "input")) && (!StrEquals(tagName, "textarea")))
                return false;

            // The comparison is case-insensitive, so disabled="TRUE" also blocks the menu.
            if (StrEquals(element.GetAttribute("disabled"), "true"))
                return false;

            if (StrEquals(tagName, "input") && (!StrEquals(element.GetAttribute("type"), "text")))
                return false;

            return true;
        }

        private static bool StrEquals(string strA, string strB)
        {
            if (strA == null && strB == null)
                return true;

            // The comparison is ordinal and ignores case. Two nulls count as equal, and one null
            // as unequal, so a null attribute value never matches a literal.
            return strA != null && strA.Equals(strB, System.StringComparison.OrdinalIgnoreCase);
        }
    }
}
