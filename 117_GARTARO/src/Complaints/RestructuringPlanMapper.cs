/*
 * Turns the restructuring plan stored as JSON on a procedure row into the report's plan model,
 * adding the genitive form of the linked contact's last name. CreatePlan reads the contact through
 * ContactBO and CreatePlanFromBuffer reads it from a preview buffer; both hand the parsed content
 * to MapPlanContent.
 */
using System;
using System.Linq;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using static OBVEVO.Data.ManagerProcedureDS;

namespace Complaints
{
    class RestructuringPlanMapper
    {
        public static ПланРеструктуризации CreatePlan(ManagerProcedureRow procedure, DateTime reportDate)
        {
            var result = new ПланРеструктуризации();
            // A null procedure yields an empty plan with no contact lookup.
            if (procedure != null)
            {
                if (procedure.Isrestructuring_plan_jsonNull() == false)
                {
                    var restructurN = JsonConvert.DeserializeObject<RestructuringPlanContent>(procedure.restructuring_plan_json);
                    // A plan with no confirm date (default DateTime) is always shown. A plan
                    // confirmed after the report date is replaced by an empty one, though the
                    // genitive name below is still filled.
                    if (restructurN.PlanConfirmDate == default(DateTime) || restructurN.PlanConfirmDate <= reportDate)
                    {
                        result = MapPlanContent(restructurN);
                    }
                }
                var contact = ContactBO.GetById(procedure.contact_id).Contact.FirstOrDefault();
                if (contact != null)
                {
                    // The contact's last name is declined into the genitive case.
                    result.Суд_родительный = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.lastname, Padezh.Genitive);
                }
            }
            return result;
        }

        /// <summary>
        /// Same rule as CreatePlan, but plan is not null-checked and the contact comes from the
        /// buffer.
        /// </summary>
        public static ПланРеструктуризации CreatePlanFromBuffer(ManagerReportPreviewDataBuffer plan, DateTime datePlan)
        {
            var manPlan = new ПланРеструктуризации();
            if (plan.ManagerProcedureRow.Isrestructuring_plan_jsonNull() == false)
            {
                var restructurN = JsonConvert.DeserializeObject<RestructuringPlanContent>(plan.ManagerProcedureRow.restructuring_plan_json);
                if (restructurN.PlanConfirmDate == default(DateTime) || restructurN.PlanConfirmDate <= datePlan)
                {
                    manPlan = MapPlanContent(restructurN);
                }
            }

            var contact = plan.ContactDsGetById(plan.ManagerProcedureRow.contact_id);
            if (contact != null)
            {
                manPlan.Суд_родительный = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contact.lastname, Padezh.Genitive);
            }
            return manPlan;
        }

        public static ПланРеструктуризации MapPlanContent(RestructuringPlanContent plan)
        {
            // Measures must not be null, since ToArray on a null list throws
            // ArgumentNullException.
            var manPlan = new ПланРеструктуризации
            {
                Список_мер = plan.Measures.ToArray()
            };


            // The confirm date is shown in the current culture's short date format, or as an empty
            // string when unset.
            manPlan.Дата_утверждения = plan.PlanConfirmDate == default(DateTime) ? "" : plan.PlanConfirmDate.Date.ToShortDateString();
            manPlan.Иная_информация = string.IsNullOrWhiteSpace(plan.OtherInfo) ? string.Empty : plan.OtherInfo;
            return manPlan;
        }
    }
}
