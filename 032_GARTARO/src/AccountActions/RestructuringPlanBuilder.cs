/*
 * Builds a restructuring plan report model from the registry queue totals of one manager
 * procedure. BuildRestructuringPlan configures RegistryTotalsArgs from the procedure row and the
 * global Settings, then fetches the queue table as of the current moment. Each queue with a
 * nonzero number goes to ЗаполнитьТребованиеCписок, which appends Требование rows to one shared
 * list. That list, in queue-table order, becomes the plan's requirement array.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using System.Collections.Generic;

namespace AccountActions
{
    internal class RestructuringPlanBuilder
    {
        public static GARTARO.Data.CS.ManagerProcedure.Report.Models.ПланРеструктуризации BuildRestructuringPlan(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var RequirementList = new List<Требование>();
            var requirementStructure = new GARTARO.Data.CS.ManagerProcedure.Report.Models.ПланРеструктуризации();

            // The time is read once, so the whole queue table is computed for a single moment.
            var calcDate = System.DateTime.Now;
            var rrg = new OBVEVO.Data.RegistryTotalsArgs(manProcRow.manager_id, manProcRow.procedure_id, manProcRow.deptor_id)
            {
                RegistryOff = Settings.Instance.ARegistryOff
            };

            // The advanced-queue settings have to be applied to rrg before GetQueueTable receives
            // it.
            rrg.InitAdvancedQueue(
                                  Settings.Instance.AdvancedQueue1,
                                  Settings.Instance.AdvancedQueue2,
                                  Settings.Instance.AdvancedQueue3,
                                  Settings.Instance.AdvancedQueue4);

            foreach (var item in RegistryFacade.GetQueueTable(rrg, calcDate, false, manProcRow.deptor_id, true))
            {
                // Any nonzero Number passes this test, so only queue 0 is skipped.
                if ((item.Number != 0) || (item.Number == 3 && item.Include != 0) )
                {
                    ЗаполнитьТребованиеCписок(RequirementList, item);
                }
            }
            requirementStructure.Список_требований = RequirementList.ToArray();
            return requirementStructure;
        }

        private static void ЗаполнитьТребованиеCписок(List<Требование> RequirementList, QueueItem queue)
        {

            // Queues 50 and 4 each become one summary row that carries the queue total and has no
            // creditor. Every other queue gives one row per claim.
            if (queue.Number == 50 || queue.Number == 4)
            {
                var requirement = new Требование();

                requirement.Номер_очереди = queue.Number;
                requirement.Часть_очереди = 0;
                requirement.Наименование_кредитора = string.Empty;
                requirement.Сумма_требования = queue.Sum;
                requirement.Сумма_погашения = 0;
                requirement.Плановая_дата_погашения = string.Empty;
                requirement.Фактическая_дата_погашения = string.Empty;

                RequirementList.Add(requirement);
            }
            else
            {
                foreach (var itemClaim in queue.Claims)
                {
                    // A claim with status Partly is kept only if its Cancel amount is nonzero.
                    // Claims with any other status are always kept.
                    if (itemClaim.Status != BaseRegistryTotalItem.StatusType.Partly || itemClaim.Cancel != 0)
                    {
                        var requirement = new Требование();

                        requirement.Номер_очереди = queue.Number;
                        requirement.Часть_очереди = queue.Include;
                        requirement.Наименование_кредитора = itemClaim.Name;
                        // For a Partly claim the requirement amount is its Cancel amount. For
                        // example, Sum 1000 with Cancel 300 gives 300 as both the requirement and
                        // the repayment. For other claims the requirement is Sum and the repayment
                        // is still Cancel.
                        requirement.Сумма_требования = itemClaim.Status == BaseRegistryTotalItem.StatusType.Partly ? itemClaim.Cancel : itemClaim.Sum;
                        requirement.Сумма_погашения = itemClaim.Cancel;
                        requirement.Плановая_дата_погашения = string.Empty;
                        requirement.Фактическая_дата_погашения = string.Empty;

                        RequirementList.Add(requirement);
                    }
                }
            }
        }
    }

}
