/*
 * Passes violation requests with string or JSON arguments to a ViolationBO built over one
 * connection and procedure id, and returns JSON or nothing. Adding and editing deserialize first
 * and save second, and each step has its own log entry and warning. Only a successful add sends a
 * usage statistic through the bridge. The two list reads return null after a warning on failure.
 * Lookup by id, deletion and the last-number query let database exceptions reach the caller.
 */
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Forms.Models;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms.Controllers
{
    internal class CViolation
    {
        private readonly ViolationBO _violationBO = null;
        private Form _subsidiaryView;
        private ISubsidiaryBridge _subsidiaryBridge;
        private ILog _log = LogManager.GetLogger(typeof(CViolation));

        public CViolation(Form subsidiaryView, IDbConnection conn, Guid manprocId, ISubsidiaryBridge bridge)
        {
            _subsidiaryView = subsidiaryView;
            _violationBO = new ViolationBO(conn, manprocId);
            _subsidiaryBridge = bridge;
        }

        /// <summary>
        /// A non-numeric id throws ArgumentException. Read and serialization errors are not caught
        /// here either, so the caller receives them.
        /// </summary>
        public string GetViolationById(string violationId)
        {
            int violationIdInt = 0;

            if (!int.TryParse(violationId, out violationIdInt))
                throw new ArgumentException("Идентификатор нарушения должен быть числом");

            Violation violation = _violationBO.GetViolationById(violationIdInt);
            return JsonConvert.SerializeObject(violation);
        }

        /// <summary>
        /// Unreadable JSON stops the method before any database call. The AddViolation statistic is
        /// sent only after the insert succeeds, and a failed insert sends nothing.
        /// </summary>
        public void AddViolation(string violationJson)
        {
            Violation violation = null;
            try
            {
                violation = JsonConvert.DeserializeObject<Violation>(violationJson);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при десериализации информации о новом нарушении перед его сохранением.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при десериализации информации о новом нарушении перед его сохранением.");
                return;
            }

            try
            {
                _violationBO.AddViolation(violation);
                _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.AddViolation);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при сохранении нового нарушения в базу данных.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при сохранении нового нарушения в базу данных.");
            }
        }

        /// <summary>
        /// Uses the same two-step handling as adding, but no statistic is sent for an edit.
        /// </summary>
        public void EditViolation(string violationJson)
        {
            Violation violation = null;
            try
            {
                violation = JsonConvert.DeserializeObject<Violation>(violationJson);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при десериализации информации о редактируемом нарушении перед его сохранением.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при десериализации информации о редактируемом нарушении перед его сохранением.");
                return;
            }

            try
            {
                _violationBO.UpdateViolation(violation);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при сохранении отредактированного нарушения в базу данных.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при сохранении отредактированного нарушения в базу данных.");
            }
        }

        /// <summary>
        /// A non-numeric id only warns. A failure inside DeleteViolation is not caught and
        /// propagates to the caller.
        /// </summary>
        public void DeleteViolation(string violationIdStr)
        {
            int violationId = 0;
            if (int.TryParse(violationIdStr, out violationId))
            {
                _violationBO.DeleteViolation(violationId);
            }
            else
            {
                Alert.Warning(_subsidiaryView, "Не задан идентификатор нарушения.");
            }
        }

        /// <summary>
        /// Returns the business object's last number for that violation type, serialized as JSON. A
        /// non-numeric type id warns and returns null, but a query failure is not caught.
        /// </summary>
        public string GetViolationLastNumberByTypeId(string violationtypeIdstr)
        {
            int violationtypeId = 0;
            if (int.TryParse(violationtypeIdstr, out violationtypeId))
            {
                return JsonConvert.SerializeObject(_violationBO.GetLastNumberByTypeId(violationtypeId));
            }
            else
            {
                Alert.Warning(_subsidiaryView, "Не задан идентификатор типа нарушения.");
                return null;
            }
        }

        /// <summary>
        /// Returns null after logging and warning if the types cannot be read.
        /// </summary>
        public string GetAllViolationTypes()
        {
            try
            {
                IList<ViolationType> violationTypeList = _violationBO.GetAllViolationTypes();
                return JsonConvert.SerializeObject(violationTypeList);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при получении типов нарушений из базы данных.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при получении типов нарушений из базы данных.");
                return null;
            }
        }

        /// <summary>
        /// Returns null after logging and warning if the violations cannot be read.
        /// </summary>
        public string GetAllViolations()
        {
            try
            {
                IList<Violation> violations = _violationBO.GetAllViolations();
                return JsonConvert.SerializeObject(violations);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при получении нарушений из базы данных.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при получении нарушений из базы данных.");
                return null;
            }
        }

    }
}
