using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Элемент со сведениями о прочем имуществе для продажи
    /// </summary>
    public class MeansItem : PersonalPropertySale, IReportable
    {
        #region Метод GetReportString (Получение отображения элемента имущества в отчете)
        /// <summary>
        /// Получение отображения элемента имущества в отчете при формировании файлов Приложения №24
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            // The name comes first, with no prefix. If Name is empty or whitespace, the
            // description becomes the first part and also gets an empty prefix.
            StringBuilder reportString = new StringBuilder();
            AddToReportString(reportString, "", "", Name);

            if (!string.IsNullOrEmpty(Description))
            {
                AddToReportString(reportString, ", ", "", Description);
            }
            return reportString.ToString();
        }
        #endregion

        /// <param name="reportString"></param>
        /// <param name="prefixNotEmpty"></param>
        /// <param name="prefixEmpty"></param>
        /// <param name="value"></param>
        /// <param name="postfix"></param>
        /// <param name="allowEmpty"> Разрешить пустой data</param>
        private void AddToReportString(StringBuilder reportString, string prefixNotEmpty, string prefixEmpty, string value, string postfix = "", bool allowEmpty = false)
        {
            // Whitespace-only values are skipped, unlike the IsNullOrEmpty check in ImmovableItem.
            // Passing allowEmpty = true appends the prefix even when the value is empty.
            if (string.IsNullOrWhiteSpace(value) && !allowEmpty)
            {
                return;
            }

            // The separator is chosen by whether the builder already holds text, so a leading
            // comma never appears.
            if (reportString.Length > 0)
            {
                reportString.Append(prefixNotEmpty);
            }
            else
            {
                reportString.Append(prefixEmpty);
            }

            reportString.Append(value);
            if (!string.IsNullOrEmpty(postfix))
            {
                reportString.Append(postfix);
            }
        }
    }
}
