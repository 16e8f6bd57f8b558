/*
 * Turns a stored restructuring plan into RestructuringSettings for a report as of a given date,
 * from a ManagerProcedureRow or from a PersonalPropertyContext. The outer overloads parse the plan
 * JSON, pass it to the plan overload only when it is confirmed by the date or has no confirm date,
 * and then set the footer from the first contact, declined with Padezh.Genitive.
 */
using System;
using System.Linq;
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using AmaCore;
using App.Core;
using App.Forms2;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace Reports2
{
    internal class RestructuringReportMapper
    {
        public static RestructuringSettings CreateRestructuringReport(ManagerProcedureDataSet.ManagerProcedureRow row, DateTime date)
        {
            RestructuringSettings settings = new RestructuringSettings();
            // A null row gives empty settings with no footer.
            if (row != null)
            {
                RestructuringPlanContent plan;
                if (!row.IsRestructuringPlanNull())
                {
                    plan = JsonConvert.DeserializeObject<RestructuringPlanContent>(row.RestructuringPlan);
                    // A plan confirmed after the date is ignored, but the footer below is still
                    // set on the empty settings.
                    if (plan.PlanConfirmDate == default(DateTime) || plan.PlanConfirmDate <= date)
                    {
                        settings = CreateRestructuringReport(plan);
                    }
                }
                // Only the first contact loaded for IdentifierValue2 is used; with no contacts the
                // footer stays unset.
                BankContactCollection.ContactRow contact = AddressRepository.LoadByKey(row.IdentifierValue2, null, null).Contacts.FirstOrDefault();
                if (contact != null)
                {
                    settings.Footer = TextUtils.DeclinePhrase(contact.Name, Padezh.Genitive);
                }
            }
            return settings;
        }

        public static RestructuringSettings CreateRestructuringReport(PersonalPropertyContext context, DateTime date)
        {
            RestructuringSettings settings = new RestructuringSettings();
            RestructuringPlanContent plan;
            if (!context.OwnerLink.IsRestructuringPlanNull())
            {
                plan = JsonConvert.DeserializeObject<RestructuringPlanContent>(context.OwnerLink.RestructuringPlan);
                if (plan.PlanConfirmDate == default(DateTime) || plan.PlanConfirmDate <= date)
                {
                    settings = CreateRestructuringReport(plan);
                }
            }
            BankContactCollection.ContactRow contact = context.FindSchedule(context.OwnerLink.IdentifierValue2);
            if (contact != null)
            {
                settings.Footer = TextUtils.DeclinePhrase(contact.Name, Padezh.Genitive);
            }
            return settings;
        }

        /// <summary>
        /// The title is the confirm date as a short date, or StringTable.EmptyValueText when no
        /// date is set; a blank OtherInfo gives an empty subtitle rather than null.
        /// </summary>
        public static RestructuringSettings CreateRestructuringReport(RestructuringPlanContent plan)
        {
            RestructuringSettings settings = new RestructuringSettings();
            settings.Measures = plan.Measures.ToArray();
            string title;
            if (plan.PlanConfirmDate == default(DateTime))
            {
                title = StringTable.EmptyValueText();
            }
            else
            {
                title = plan.PlanConfirmDate.Date.ToShortDateString();
            }
            settings.Title = title;
            settings.Subtitle = string.IsNullOrWhiteSpace(plan.OtherInfo) ? string.Empty : plan.OtherInfo;
            return settings;
        }
    }
}
