/*
 * Fetches living-wage figures from a datamart service, either for one address or for all regions,
 * as of today's date. Each public call first authenticates with the token, contract number and
 * manager id given to the constructor, and records the outcome in LastIsAuth. It queries only when
 * authentication succeeded and support is active. Any failure is logged and becomes a null result
 * instead of an exception, with WebException details formatted by GetWebExceptionText.
 */
using System;
using System.Collections.Generic;
using System.Text;
using gartaro.datamart;
using Interop.Datamart;
using OBVEVO.Data;
using log4net;
using System.Net;
using System.IO;

namespace OBVEVO.CaseBook.LivingWage
{
	/// <summary>
	/// Класс содержит данные по прожиточному минимуму
	/// </summary>
	public class LivingWageInfo
	{
	    /// <summary>
	    /// Built in the constructor from the datamart API link setting and handed to the auth
	    /// helper before each query.
	    /// </summary>
	    private gartaro.datamart.Client _dataMartApiAdapter;
		private readonly DatamartAuthHelper _datamartAuthHelper = null;
	    private string _productEdition = string.Empty;
        private Client DataMartApiAdapter
        {
            get { return _dataMartApiAdapter; }
            set { _dataMartApiAdapter = value; }
        }
	    private string _guidKey = string.Empty;
		private string _contractNumber= string.Empty;
		private string _regNumber = String.Empty;
	    /// <summary>
	    /// When false, both queries return null even after a successful authentication.
	    /// </summary>
	    private bool _supportIsActive = true;
		private Guid _managerId;

	    /// <summary>
	    /// Set before the support check, so it can be true while the query result is null.
	    /// </summary>
	    public bool LastIsAuth { get; private set; }

		// Logger
		private static readonly ILog _log = LogManager.GetLogger(typeof(LivingWageInfo));

	    /// <summary>
	    /// The client and auth helper are built once here and reused by every query; the
	    /// credentials are kept for authentication on each call.
	    /// </summary>
	    public LivingWageInfo(Guid managerId, string token, string contractNumber, string productEdition, bool supportIsActive)
		{
            DataMartApiAdapter = new Client(OBVEVO.Common.Settings.Instance.DatamartAPILink);
			_datamartAuthHelper = new DatamartAuthHelper(DB.g_Connection);
            _productEdition = productEdition;
			_guidKey = token;
			_contractNumber = contractNumber;
	        _supportIsActive = supportIsActive;
			_managerId = managerId;
		}

        /// <summary>
        /// Returns null when authentication fails, support is inactive or any exception occurs;
        /// otherwise it returns the service reply for the address, dated today as yyyy-MM-dd.
        /// Authentication uses the manager id given to the constructor.
        /// </summary>
        public Client.SubLevelResponce GetLivingWageInfo(string address, Guid managerId)
        {
            Client.SubLevelResponce livingWageDate = null;
            try
            {
                // Only the exact, case-sensitive edition string Enterprise selects enterprise
                // authentication.
                bool isEnterprise = _productEdition == "Enterprise";
                LastIsAuth = _datamartAuthHelper.TryAuthBySettings(DataMartApiAdapter, _managerId, _guidKey, _contractNumber, isEnterprise);
                if (LastIsAuth)
                {
                    DateTime currentDate = DateTime.Now;
                    if (!_supportIsActive) return livingWageDate;
                    Client.SubLevelInfo info = new Client.SubLevelInfo();
                    info.addres = address;
                    info.start_date = currentDate.ToString("yyyy-MM-dd");
                    livingWageDate = DataMartApiAdapter.GetSubLevel(info);


                }

                return livingWageDate;
            }
            catch (WebException webException)
            {
                _log.ErrorFormat("Ошибка при попытке получить данные по прожиточным минимумам. {0}", GetWebExceptionText(webException));
                return livingWageDate;
            }
            catch (Exception exception)
            {
                _log.Error(String.Format("Не удалось получить данные по прожиточным минимумам. Причина: {0}", exception.Message), exception);
                return livingWageDate;
            }
        }

        /// <summary>
        /// Same flow as GetLivingWageInfo, but it asks for every region's values as of today; the
        /// dictionary keys come from the service.
        /// </summary>
        public IDictionary<string, Client.SubLevelBase> GetLivingWageByRegions()
        {
            IDictionary<string, Client.SubLevelBase> livingWageRegions = null;
            try
            {
                bool isEnterprise = _productEdition == "Enterprise";
                LastIsAuth = _datamartAuthHelper.TryAuthBySettings(DataMartApiAdapter, _managerId, _guidKey, _contractNumber, isEnterprise);
                if (LastIsAuth)
                {
                    DateTime currentDate = DateTime.Now;
                    if (!_supportIsActive) return livingWageRegions;
                 
                   livingWageRegions= DataMartApiAdapter.GetAllSubLevels(currentDate.ToString("yyyy-MM-dd"));
                }

                return livingWageRegions;
            }
          
            catch (WebException webException)
            {
                _log.ErrorFormat("Ошибка при попытке получить данные по прожиточным минимумам. {0}", GetWebExceptionText(webException));
                return livingWageRegions;
            }
            catch (Exception exception)
            {
                _log.Error(String.Format("Не удалось получить данные по прожиточным минимумам. Причина: {0}", exception.Message), exception);
                return livingWageRegions;
            }
        }

		/// <summary>
		/// With a response, builds the address, then, for HTTP responses only, the status code
		/// number and name, then the body if it is non-empty and not HTML; e.g. a 404 JSON reply
		/// gives the address, 404 NotFound and the JSON text. Without a response, it returns a
		/// fixed connection-problem message.
		/// </summary>
		public string GetWebExceptionText(WebException ex)
		{
			if (ex.Response != null)
			{
				string address = ex.Response.ResponseUri.ToString();

				HttpStatusCode statusCode = 0;
				string statusContent = null;

				if (ex.Response is HttpWebResponse)
				{
					HttpWebResponse hwr = (HttpWebResponse)ex.Response;
					statusCode = hwr.StatusCode;
					if (!hwr.ContentType.Contains("text/html"))
					{//Можем получить текст ошибки только для заранее понятных нам типов данных (в браузер не выводится)
						statusContent = GetContent(hwr);
					}
				}

				StringBuilder sb = new StringBuilder();
				sb.AppendFormat("Адрес: {0}", address);
				if ((int)statusCode != 0)
				{
					sb.AppendFormat(", Код ответа: {0} {1}", (int)statusCode, statusCode);
					if (!string.IsNullOrEmpty(statusContent))
					{
						sb.AppendFormat(", Текст ответа: {0}", statusContent);
					}
				}

				return sb.ToString();
			}
			else
			{
				return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
			}
		}

		/// <summary>
		/// Reads the whole body with the reader's default encoding, and disposing the reader also
		/// closes the response stream. It returns empty when the stream cannot be read or was
		/// already disposed.
		/// </summary>
		private string GetContent(HttpWebResponse hwr)
		{
			string result = string.Empty;
			try
			{
				System.IO.Stream stream = hwr.GetResponseStream();
				if (stream.CanRead)
				{
					using (StreamReader reader = new StreamReader(stream))
					{
						result = reader.ReadToEnd();
					}
				}
				return result;
			}
			catch (ObjectDisposedException)
			{//На фоне каких-то ошибок при недостаточной авторизации клиента появляется эксепшен при попытке чтения из ResponseStream
				return string.Empty;
			}
		}
	}//class LivingWageInfo
}
