using System;
using System.Collections.Generic;
using System.Net;
    using Interop.Mimelio.Base;
    using Interop.Mimelio.Subsidiary.Model;
using Newtonsoft.Json;

namespace Interop.Mimelio.Subsidiary
{
    /// <summary>
    /// Класс для работы с информацией о КДЛ.
    /// </summary>
    public class SubsidiaryAPI : BaseAPI
    {
        /// <summary>
        /// Инициализирует новый экземпляр класса SubsidiaryAPI.
        /// </summary>
        public SubsidiaryAPI()
        {
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса SubsidiaryAPI.
        /// </summary>
        /// <param name="token">Токен по подписке Пробили.ру.</param>
        public SubsidiaryAPI(string token)
            : base(string.Empty, token, null)
        {
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса SubsidiaryAPI.
        /// </summary>
        /// <param name="server">Ссылка на АПИ Пробили.ру.</param>
        /// <param name="token">Токен по подписке Пробили.ру</param>
        public SubsidiaryAPI(string server, string token)
            : base(server, token, null)
        {
        }

        /// <summary>
        /// Возвращает список КДЛ по ОГРН должника
        /// </summary>
        /// <param name="ogrn">ОГРН должника</param>
        /// <returns>Список КДЛ</returns>
        public IEnumerable<MimelioControlPerson> SearchControlPersons(string ogrn)
        {
            string url = string.Format("/ama/egrulxml?ogrn={0}&token={1}", ogrn, Token);

            try
            {
                string answer = SendRequest(Server, url);
                var parser = new ControlPersonsParser();
                return parser.GetControlPersons(answer);
            }
            catch (WebException ex)
            {
                // Only a 400 answer counts as "no control persons found"; any other failure,
                // including a parse error, is rethrown wrapped.
                if (ex.Response is HttpWebResponse && ((HttpWebResponse)ex.Response).StatusCode == HttpStatusCode.BadRequest)
                {
                    // если сервер вернул BadRequest (ошибка получения КДЛ по ОГРН), то отдаём пустой список
                    return new List<MimelioControlPerson>();
                }

                throw new Exception("Ошибка при получении списка КДЛ по ОГРН должника", ex);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении списка КДЛ по ОГРН должника", ex);
            }
        }
    }
}
