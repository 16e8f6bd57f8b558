using Interop.Instruction;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Model;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Реализует методы, вызываемые из браузера, не связанные с текущей вкладкой
    /// </summary>
    public partial class FormSubsidiaryMain : WebBrowserFormBase
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Закрывает форму
        /// </summary>
        public void CloseForm()
        {
            this.Close();
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Открывает сайт Росреестра в браузере
        /// </summary>
        /// <returns></returns>
        public string OpenDordador()
        {
            return OpenSite(Settings.Instance.RsitLink);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Открывает Личный кабинет Росреестра в браузере
        /// </summary>
        /// <returns></returns>
        public string OpenDordadorProfile()
        {
            return OpenSite(Settings.Instance.RsitProfileLink);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Открывает инструкцию по входу на сайт
        /// </summary>
        public void OpenDordadorWithLoginPopup()
        {
            string url = InstructionUrlHelper.GetUrl(InstructionUrlIds.RsitLoginPopup);
            OpenSite(url);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Открывает инструкцию по подписке на Пробили.ру
        /// </summary>
        public void OpenMimelioSubscribeInstruction()
        {
            string url = InstructionUrlHelper.GetUrl(InstructionUrlIds.MimelioSubscribe);
            OpenSite(url);
        }

        /// <summary>
        /// Открывает веб-ресурс в браузере по умолчанию и возвращает результат в виде json-строки
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private string OpenSite(string url)
        {
            string errorMessage = string.Empty;

            try
            {
                // Only absolute http and https addresses are opened; anything else returns an
                // error without launching a process.
                if (url.StartsWith("http://") || url.StartsWith("https://"))
                {
                    WinAPIWrapper.ShellExecute(url);
                }
                else
                {
                    errorMessage = "Указанная ссылка не является ссылкой на веб-ресурс";
                }
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
                _log.Error(ex.Message, ex);
            }

            var result = new Dictionary<string, object>();
            // The JSON is always {"result": bool}, with "error" added only on failure.
            bool success = string.IsNullOrEmpty(errorMessage);
            result.Add("result", success);
            if (!success)
            {
                result.Add("error", errorMessage);
            }

            return JsonConvert.SerializeObject(result);
        }
        
        /// <summary>
        /// Метод, вызываемый из браузера. Открывает почтовый клиент по умолчанию для отправки письма в техподдержку
        /// </summary>
        public void MailToSupport()
        {
            // Launches the default mail handler through the mailto scheme; no exception handling
            // here.
            Process.Start("mailto:" + Settings.Instance.SupportEmail);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Загружает форму Подключение поддержки
        /// </summary>
        public void ShowActivateSupportForm()
        {
            _subsidiaryBridge.ShowActivateSupportForm();
            // The page is reloaded after the support dialog so it reads the support state again.
            WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.FormSubsidiaryMain);
            SetContextMenuItemForInputElement();
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Форму пакетного запроса
        /// </summary>
        public void OpenPacketRequest()
        {
            // The declaration date dialog runs first, before the packet request form opens.
            _subsidiaryBridge.SetProcedureDeclarationDateByDialog(_manProcId, this);
            _subsidiaryBridge.OpenPacketRequest(_manProcId, this);
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Загружает форму для работы с Пробили.ру
        /// </summary>
        /// <returns></returns>
        public string GetMimelioOptions()
        {
            string token = string.Empty;

            bool searchAvailable = true;
            try
            {
                token = _subsidiaryBridge.GetLicenseToken();
            }
            catch
            {
                // Without a token the URL is still built with an empty auth_token and
                // searchAvailable is false.
                searchAvailable = false;
            }

            var analyticsSite = Settings.Instance.ALinkAnalytics;
            var version = Settings.Instance.PRODUCT_VERSION_FULL;

            // %QUERY is left literally in the URL as a placeholder for the page to substitute with
            // the search text.
            var searchUrl = $"{analyticsSite}/rest/company?auth_token={token}&query=%QUERY&limit=20" +
                        $"&offset=0&ver={version}" +
                        $"&options[category]=&options[region]=" +
                        $"&options[city]=&options[street]=&options[ogrn]=" +
                        $"&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=" +
                        $"&options[court]=";

            bool supportIsActive = GetSupportIsActive();

            return JsonConvert.SerializeObject(new SearchSettings
            {
                SearchUrl = searchUrl,
                SupportIsActive = supportIsActive,
                SearchAvailable = searchAvailable,
                Version = version,
                Token = token
            });
        }

        /// <summary>
        /// Метод, вызываемый из НЕ браузера. Получает токен для доступа к сервису Пробили
        /// </summary>
        /// <returns></returns>
        public override string GetToken()
        {
            try
            {
                // Any token failure becomes an empty string instead of an exception.
                return _subsidiaryBridge.GetLicenseToken();
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Если поддержка активна, то возвращает true, иначе false
        /// </summary>
        /// <returns></returns>
        public bool GetSupportIsActive()
        {
            return _subsidiaryBridge.GetSupportIsActive();
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Если триальный период активен, то возвращает true, иначе false
        /// </summary>
        public bool GetIsTrial()
        {
            return _subsidiaryBridge.GetIsTrial();
        }
    }
}
