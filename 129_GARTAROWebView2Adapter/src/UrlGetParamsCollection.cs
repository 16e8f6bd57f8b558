using System.Collections.Generic;
using System.Web;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Параметры строки запроса Url
    /// </summary>
    public class UrlGetParamsCollection
    {
        /// <summary>
        /// Словарь параметров, где в ключе располагаются имена параметров,
        /// а в значении словаря расположены значения параметров
        /// </summary>
        public Dictionary<string, string> UrlParams = new Dictionary<string, string>();
        /// <summary>
        /// Конструктор класса, который заполняет параметры из Url
        /// </summary>
        /// <param name="url">Строка Url запроса</param>
        public UrlGetParamsCollection(string url)
        {
            if (url == null) return;
            // Everything after the first question mark is parsed, so a #fragment stays part of the
            // last value.
            var startPoint = url.IndexOf('?');
            if (startPoint == -1) return;
            var urlPart = url.Substring(startPoint + 1);
            var urlParams = urlPart.Split('&');
            foreach (var item in urlParams)
            {
                string key = null;
                string value = null;
                // Only the first '=' splits, e.g. a=b=c gives key a and value b=c. A part without
                // '=' gets a null value.
                var i = item.IndexOf('=');
                if (i >= 0)
                {
                    // Keys are not URL-decoded, only values are.
                    key = item.Substring(0, i);
                    value = HttpUtility.UrlDecode(item.Substring(i + 1));
                }
                else
                {
                    key = item;
                }
                // For a repeated key the first value wins, e.g. ?x=1&x=2 keeps 1.
                if (!UrlParams.ContainsKey(key))
                {
                    UrlParams.Add(key, value);
                }
            }
        }
    }
}
