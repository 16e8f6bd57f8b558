using System;
using System.Collections.Generic;
using System.Web;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Парсинг параметров строки запроса, из строки содержащей URL.
    /// </summary>
    public class UrlGetParamsCollection
    {
        /// <summary>
        /// Коллекция, в которую преобразуется строка запроса из Uri.
        /// </summary>
        public Dictionary<string, string> UrlParams = new Dictionary<string, string>();

        /// <summary>
        /// Конструктор.
        /// Заполнение коллекции UrlParams из строки с ссылкой.
        /// </summary>
        /// <param name="url">Ссылка строка</param>
        public UrlGetParamsCollection(string url)
        {
            // A null URL or one without "?" leaves the collection empty.
            if (url == null)
            {
                return;
            }

            int prmPosition = url.IndexOf('?');
            if (prmPosition == -1)
            {
                return;
            }

            string query = url.Substring(prmPosition + 1);
            string[] prmArr = query.Split('&');

            foreach (var itemParam in prmArr)
            {
                string prmName = null;
                string prmValue = null;

                // Splits on every "=", so in "a=b=c" only "b" is kept as the value.
                string[] itemArr = itemParam.Split('=');

                if (itemArr.Length > 0)
                {
                    prmName = itemArr[0];
                }
                
                if (itemArr.Length > 1)
                {
                    // Only values are URL-decoded; names are kept raw, and a parameter without "="
                    // gets a null value.
                    prmValue = HttpUtility.UrlDecode(itemArr[1]);
                }

                // On a repeated name the first value is kept and later ones are ignored.
                if (!UrlParams.ContainsKey(prmName))
                {
                    UrlParams.Add(prmName, prmValue);
                }
            }
        }
    }
}
