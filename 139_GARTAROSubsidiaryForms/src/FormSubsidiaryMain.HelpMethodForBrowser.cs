using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.Models;
using GARTARO.Subsidiary.Forms.Helpers;
using Interop.Mimelio.Subsidiary;
using Newtonsoft.Json;
using OBVEVO.Common;
using System;

namespace GARTARO.Subsidiary.Forms
{
    partial class FormSubsidiaryMain
    {
        /// <summary>
        /// Метод, вызываемый из браузера. Проверяет наличие подписки на Пробили.ру
        /// </summary>
        /// <returns></returns>
        public bool HasMimelioSubscription()
        {
            return _subsidiaryBridge.HasMimelioSubscription();
        }

        /// <summary>
        /// Проверяет, можно ли выгрузить справку о КДЛ. Если нет, то запрещаем выгрузку справки о КДЛ
        /// </summary>
        /// <returns></returns>
        private bool CanDownloadControlPersonDocument()
        {
            try
            {
                if (!_subsidiaryBridge.HasMimelioSubscription())
                {
                    _log.Debug("Нет возможности загрузить справку о КДЛ, потому что нет подписки на Пробили.ру");
                    return false;
                }

                // These two objects are created but not used in the checks below.
                var cpDocumentDownloader = new ControlPersonAPI(_subsidiaryBridge.GetLicenseToken());
                var dataAccessHelper = new ControlPersonTaskDataHelper();

                ControlPersonTaskDataDB cpDocumentSavedTaskData = null;

                var mimelioDebtorData = _mimelioControlPersonDocumentBO.GetMimelioDebtorData(_manProcId);
                if (mimelioDebtorData == null)
                {
                    _log.Debug("Нет возможности загрузить справку о КДЛ, потому что не заполнены ИНН или ОГРН должника.");
                    return false;
                }

                cpDocumentSavedTaskData = _mimelioControlPersonDocumentBO.GetMimelioControlPersonSavedTaskData(_manProcId);

                // 1. Если данные не были загружены заранее - просим пользователя загрузить их
                // 2. Если актуальны данные должника не равны сохранённым данным - просим пользователя сохранить данные заново
                bool needToLoadDebtorData = false;
                // Same rule as the data-exchange check: a stored task id is required, and an empty
                // hash counts as current.
                bool isControlPersonsLoaded = cpDocumentSavedTaskData != null 
                                                && cpDocumentSavedTaskData.TaskId.HasValue;

                if (isControlPersonsLoaded
                        && !String.IsNullOrEmpty(cpDocumentSavedTaskData.InnOgrnHash))
                {
                    needToLoadDebtorData = !_mimelioControlPersonDocumentBO.IsCurrentDebtorDataActual(
                                                                                cpDocumentSavedTaskData.InnOgrnHash,
                                                                                mimelioDebtorData);
                }

                return isControlPersonsLoaded && !needToLoadDebtorData;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при проверке возможности загрузки справки КДЛ", ex);
                // Any failure disables the document download instead of breaking the content load
                // that calls this.
                return false;
            }
        }

        /// <summary>
        /// Формирует json-строку из входного сообщения. 
        /// Используется для отправки ошибки из бэкграундного потока в браузер
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private string GetErrorObjectJson(string message)
        {
            // Produces {"Mes": message}.
            return JsonConvert.SerializeObject(
                                new
                                {
                                    Mes = message
                                });
        }

    }
}
