/*
 * Builds JSON strings for creditors-meeting screens: lists of people to notify or to register as
 * meeting members, representative models, and the document templates offered for a meeting.
 * Creditor lists follow one path. The business-object classes load typed DataSets,
 * AddCreditorsToList turns their rows into NotifyMember entries, and Json.NET serializes the
 * result. Template lists come from document group tables, with fixed entries added according to
 * the meeting type and the procedure id. The methods keep only local state, and each public one
 * writes a start and a finish line through the class's log field at warning level.
 */
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Document;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Common;
using OBVEVO.Common.CS.DataMap;

namespace OBVEVO.Model.Assembly
{
    public static partial class JsonDBFactory
    {
        #region Получение участников для уведомлений по этапам реализации имущества
        /// <summary>
        /// Collects third-stage notification recipients for one procedure as of assemblyDate. It
        /// makes two queue passes (queue parts 1 and 2, stage 3) into a single list and returns
        /// that list serialized.
        /// </summary>
        public static string GetCreditorsThirdStageForNotification(System.Guid manProcId, System.DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetCreditorsThirdStageForNotification));
            List<NotifyMember> lstFinding = new List<NotifyMember>();
            // The description text of the КонкурсныйКредитор status is passed to every
            // AddCreditorsToList call below as the status label for the entries it builds.
            string statusIncludedCompletely = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор);
            // The queue parts are 1 and 2 and the stage code is 3. They are byte values because
            // that is the parameter type used by the registry queries below.
            byte firstQueueAmount = 1,
                 secondQueueAmount = 2,
                 stageCode = 3;
            ContactDS.ContactDataTable creditorsFirstQueue = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, firstQueueAmount, stageCode);
            ContactDS.ContactDataTable creditorsSecondQueue = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, secondQueueAmount, stageCode);
            var creditorRegistryDS = new CreditorRegistryDS();
            // One CreditorRegistryDS is filled in three steps: registry rows for stage 3, then the
            // claims included as of assemblyDate, then the claim history. The finished dataset is
            // handed to both AddCreditorsToList calls, so it must be fully loaded before the first
            // of them.
            CreditorRegistryBO.GetAllFirstSecondParts(manProcId, stageCode, creditorRegistryDS);
            CreditorClaimBO.GetListIncludedByManProcId(creditorRegistryDS, assemblyDate, manProcId);
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryDS, manProcId);
            // The second-queue table is passed before the first-queue table. Both calls fill the
            // same lstFinding, and entries with the same Id are not merged here.
            JsonDBFactory.AddCreditorsToList(creditorsSecondQueue, lstFinding, statusIncludedCompletely, manProcId, assemblyDate, stageCode, creditorRegistryDS);
            JsonDBFactory.AddCreditorsToList(creditorsFirstQueue, lstFinding, statusIncludedCompletely, manProcId, assemblyDate, stageCode, creditorRegistryDS);
            var creditors = lstFinding;
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetCreditorsThirdStageForNotification));
            log.WarnFormat("AssemblyController закончили выполнение GetCreditorsForNotification");
            return JsonConvert.SerializeObject(creditors);
        }

        /// <summary>
        /// Collects notification recipients for a builders meeting in three separate lists and
        /// merges them by Id. Stage 10 queue entries come first, then stage 3 queue entries, then
        /// building-claim entries.
        /// </summary>
        public static string GetCreditorsBuildersForNotification(System.Guid manProcId, System.DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetCreditorsBuildersForNotification));
            string statusIncludedCompletely = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор),
                   statusIncludedBuildings = CodeAndDescriptionAttribute.GetDescription(StatusRepr.УчастникСтроительства);
            // The queue parts are 1 and 2. Stage 10 is used for the first pass and 3 for the
            // second. The variable secondStage holds the value 3.
            byte firstQueueAmount = 1,
                 secondQueueAmount = 2,
                 secondStage = 3,
                 basicStage = 10;
            ContactDS.ContactDataTable creditorsFirstQueueFirstStage = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, firstQueueAmount, basicStage);
            ContactDS.ContactDataTable creditorsSecondQueueFirstStage = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, secondQueueAmount, basicStage);
            var creditorRegistryDS = new CreditorRegistryDS();
            // The registry dataset is loaded once with GetAllForBuildingAssembly and then gets its
            // claims and claim history. The same instance is shared by all three passes, including
            // the stage 3 pass.
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorRegistryDS);
            CreditorClaimBO.GetListIncludedByManProcId(creditorRegistryDS, assemblyDate, manProcId);
            CreditorClaimHistoryBO.GetListByManprocId(creditorRegistryDS, manProcId);
            List<NotifyMember> lstFinding = new List<NotifyMember>();
            // Stage 10 pass. As in the third-stage method, the second queue is passed before the
            // first, and both go into lstFinding.
            AddCreditorsToList(creditorsSecondQueueFirstStage, lstFinding, statusIncludedCompletely, manProcId, assemblyDate, basicStage, creditorRegistryDS);
            AddCreditorsToList(creditorsFirstQueueFirstStage, lstFinding, statusIncludedCompletely, manProcId, assemblyDate, basicStage, creditorRegistryDS);
            // Stage 3 pass. It fills its own list so that it can be merged below with lower
            // priority than the stage 10 entries.
            ContactDS.ContactDataTable creditorsFirstQueueSecondStage = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, firstQueueAmount, secondStage);
            ContactDS.ContactDataTable creditorsSecondQueueSecondStage = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, secondQueueAmount, secondStage);
            var lstSecondFinding = new List<NotifyMember>();
            JsonDBFactory.AddCreditorsToList(creditorsSecondQueueSecondStage, lstSecondFinding, statusIncludedCompletely, manProcId, assemblyDate, secondStage, creditorRegistryDS);
            JsonDBFactory.AddCreditorsToList(creditorsFirstQueueSecondStage, lstSecondFinding, statusIncludedCompletely, manProcId, assemblyDate, secondStage, creditorRegistryDS);
            // Building-claim members as of assemblyDate. This table is read without any queue or
            // stage argument.
            ContactDS.ContactDataTable creditorsThirdQueueSecondStage = CreditorRegistryBO.GetIncludedBuildingByDate(manProcId, assemblyDate);
            var lstThirdFinding = new List<NotifyMember>();
            // The stage value 100 is passed only for the building-claim pass, with the
            // УчастникСтроительства status text instead of КонкурсныйКредитор, so these entries are
            // built differently from the queue-based ones.
            JsonDBFactory.AddCreditorsToList(creditorsThirdQueueSecondStage, lstThirdFinding, statusIncludedBuildings, manProcId, assemblyDate, 100, creditorRegistryDS);
            // The lists are merged by priority. Every stage 10 entry is kept, including repeated
            // Ids within that list. A stage 3 or building entry is added only if no entry already
            // in creditors has its Id. AddRange inserts items one at a time while the Where filter
            // runs, so a later duplicate inside the same list is also dropped. For example, stage
            // 10 Ids {A}, stage 3 Ids {A, B, B} and building Ids {B, C} give A, B, C.
            var creditors = new List<NotifyMember>();
            creditors.AddRange(lstFinding);
            creditors.AddRange(lstSecondFinding.Where(x => !creditors.Any(c => c.Id == x.Id)));
            creditors.AddRange(lstThirdFinding.Where(x => !creditors.Any(c => c.Id == x.Id)));
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetCreditorsBuildersForNotification));
            log.WarnFormat("AssemblyController закончили выполнение GetCreditorsForNotification");
            return JsonConvert.SerializeObject(creditors);
        }

        /// <summary>
        /// Loads the debtor's workers who are marked as assembly members and returns them as
        /// NotifyMember entries. The group label passed to the helper is the fixed string
        /// "кредиторы". assemblyDate does not take part in the lookup.
        /// </summary>
        public static string GetWorkersForNotification(System.Guid deptorId, System.DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetWorkersForNotification));
            List<NotifyMember> lstFinding = new List<NotifyMember>();
            var worker = WorkerBO.GetByDeptorIdAndIsMemberAssembly(deptorId);
            var table = new ContactDS();
            // The new ContactDS and lstFinding are both passed to the helper to be filled. Only
            // lstFinding is serialized.
            JsonDBFactory.AddWorkersToContactDsAndToListForMembers(worker, table, lstFinding, "кредиторы");
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetWorkersForNotification));
            log.WarnFormat("AssemblyController закончили выполнение " + nameof(GetWorkersForNotification));
            return JsonConvert.SerializeObject(lstFinding);
        }

        /// <summary>
        /// Uses the same worker lookup and helper as GetWorkersForNotification. The only difference
        /// is that a CreditorMember list is filled and serialized instead of a NotifyMember list.
        /// </summary>
        public static string GetWorkersForMembers(System.Guid deptorId, System.DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetWorkersForMembers));
            List<CreditorMember> lstFinding = new List<CreditorMember>();
            var worker = WorkerBO.GetByDeptorIdAndIsMemberAssembly(deptorId);
            var table = new ContactDS();
            JsonDBFactory.AddWorkersToContactDsAndToListForMembers(worker, table, lstFinding, "кредиторы");
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetWorkersForMembers));
            log.WarnFormat("AssemblyController закончили выполнение " + nameof(GetWorkersForMembers));
            return JsonConvert.SerializeObject(lstFinding);
        }

        /// <summary>
        /// Collapses creditors that share an Id into a single entry by adding up their Deposit and
        /// NotDeposit claim sums. The output follows the order in which each Id first appears.
        /// </summary>
        private static List<CreditorMember> SumDuplicateCreditors(List<CreditorMember> creditors)
        {
            log.WarnFormat("JsonDBFactory начали выполнение SummationDuplicateCreditors");
            List<CreditorMember> lstFinding = new List<CreditorMember>();
            foreach (var items in creditors.GroupBy(x => x.Id))
            {
                // The first object of each group is changed in place and returned, so the caller's
                // objects are modified. Every ClaimSum must be non-null, or the property access
                // throws.
                var item = items.First();
                // A null sum on the kept item becomes 0 before anything is added to it. Without
                // this, adding to null with += would leave the result null.
                if (item.ClaimSum.Deposit == null) item.ClaimSum.Deposit = 0;
                if (item.ClaimSum.NotDeposit == null) item.ClaimSum.NotDeposit =0 ;
                // Example: deposits 100, null and 50 for one Id give 100 + 0 + 50 = 150.
                // NotDeposit values null and 20 give 0 + 20 = 20.
                foreach (var itemothers  in items.Skip(1))
                {
                    item.ClaimSum.Deposit += itemothers.ClaimSum.Deposit ?? 0;
                    item.ClaimSum.NotDeposit += itemothers.ClaimSum.NotDeposit ?? 0;
                }
                
                lstFinding.Add(item);
            }
            log.WarnFormat("JsonDBFactory закончили выполнение SummationDuplicateCreditors");
            return lstFinding;
        }
        #endregion

        #region Получение участников для формирования собрания

        /// <summary>
        /// Maps every representative returned for the procedure with ConstructRepresentativeModel.
        /// The Select is lazy, so the mapping actually runs inside SerializeObject, after the two
        /// finish log lines.
        /// </summary>
        public static string GetRepresentatives(Guid manProcId)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetRepresentatives));
            var members = AssemblyRepresentativeBO.GetForProcedureByStatusPartyOwnerWorker(manProcId).AssemblyRepresentative.Select(x => ConstructRepresentativeModel(x));
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetRepresentatives));
            log.WarnFormat("AssemblyController закончили выполнение " + nameof(GetRepresentatives));
            return JsonConvert.SerializeObject(members);
        }

        public static string GetRepresentativesByID(Guid representativeID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetRepresentativesByID));
            // Takes row 0 without checking the row count. The lookup must return at least one row,
            // or the index throws.
            var representative = AssemblyRepresentativeBO.GetByID(representativeID).AssemblyRepresentative[0];

            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetRepresentativesByID));

            log.WarnFormat("AssemblyController закончили выполнение GetRepresentativeById");
            return JsonConvert.SerializeObject(ConstructRepresentativeModel(representative));
        }

        /// <summary>
        /// Builds the list of document templates for a meeting of the given type in procedure
        /// procedureId. The list is assembled in three stages: builder-group templates
        /// (BuilderCreditors only), then the group-table templates minus excluded documents, then
        /// fixed templates chosen by meeting type and by comparing procedureId with the procedure
        /// type ids.
        /// </summary>
        public static string GetTemplatesByGroup(Guid procedureId, AssemblyType assemblyType)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetTemplatesByGroup));
            int descriptionGroup,
                groupId;
            List<MeetingDocumentTemplate> templates = new List<MeetingDocumentTemplate>();

            // For a BuilderCreditors meeting, only documents on the builder exclusion list are
            // taken from groups 14 and 15. These templates are added on top of the general list
            // built below, not in place of it.
            if (assemblyType == AssemblyType.BuilderCreditors)
            {
                // Unlike excludedIds further down, this list is used as an include filter. Only
                // group 14 or 15 rows whose document_id is in it are kept.
                var excludedBuilderIds = GetExcludedBuilderAssemblyDocumentIds();
                descriptionGroup = 15;
                groupId = 14;
                var docsForGroup = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Util.ConvertLongToGuid(groupId));
                docsForGroup.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Util.ConvertLongToGuid(descriptionGroup)));
                // If the same document_id appears in both groups, only its first row is used.
                var groups = docsForGroup.DocumentGroupValues.Where(x => excludedBuilderIds.Contains(x.document_id)).GroupBy(x => x.document_id).Select(x => x.First());
                foreach (var group in groups)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = group.action_id,
                        DocumentId = group.document_id,
                        DocumentName = group.documentname
                    });
                }
            }

            // groupId starts at 10 and is changed for the three special meeting types. Other
            // types, including Creditors and BuilderCreditors, keep 10.
            descriptionGroup = 10;
            groupId = 10;
            if (assemblyType == AssemblyType.Builders)
            {
                groupId = 14;
            }
            if (assemblyType == AssemblyType.Workers)
            {
                groupId = 16;
            }
            if (assemblyType == AssemblyType.Committee)
            {
                groupId = 17;
            }
            DocumentGroupValuesDS docsGroup;
            // Only Creditors and BuilderCreditors also merge description group 10; with groupId 10
            // this loads the same group twice, and the GroupBy below removes repeated document_id
            // rows. The special types read only their own group.
            if (assemblyType == AssemblyType.Creditors || assemblyType == AssemblyType.BuilderCreditors)
            {
                docsGroup = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Util.ConvertLongToGuid(groupId));
                docsGroup.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Util.ConvertLongToGuid(descriptionGroup)));
            }
            else
            {
                docsGroup = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Util.ConvertLongToGuid(groupId));
            }

            // These ids are removed from the group-table templates only. The builder-group
            // templates above and the fixed templates below are not filtered by them.
            var excludedIds = GetExcludedAssemblyDocumentIds();
            // Document 10442 is kept out of Committee meetings only. excludedIds is changed in place,
            // so GetExcludedAssemblyDocumentIds must return a list that allows Add.
            if (assemblyType == AssemblyType.Committee)
            {
                excludedIds.Add(Util.ConvertLongToGuid(10442));
            }

            // Rows are grouped by document_id within this query only. A document already added by
            // the BuilderCreditors branch is not compared against these rows.
            templates.AddRange(docsGroup.DocumentGroupValues.Where(x => !excludedIds.Contains(x.document_id)).GroupBy(x => x.document_id).Select(x => x.First()).Select(x => new MeetingDocumentTemplate
            {
                ActionId = x.action_id,
                DocumentId = x.document_id,
                DocumentName = x.documentname
            }));


            // One id for each of the six ManagerProcedureType values. The fixed templates below
            // are chosen by comparing procedureId against these ids.
            var zalnenexSalesManId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew);
            var grandBidId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew);
            var vfosSpecialId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew);
            var micexId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew);
            var vfosRegionId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization);
            var vfosFederalId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);
            // Committee, Workers and Builders meetings all get the "Пакет бюллетеней" template
            // (action 1126, document 209). All other meeting types go to the else branch.
            if (assemblyType == AssemblyType.Committee || assemblyType == AssemblyType.Workers || assemblyType == AssemblyType.Builders)
            {
                templates.Add(new MeetingDocumentTemplate
                {
                    DocumentName = "Пакет бюллетеней",
                    ActionId = Util.ConvertLongToGuid(1126),
                    DocumentId = Util.ConvertLongToGuid(209)
                });
                // These conditions are chained with else-if, so a Builders meeting adds at most
                // one report template. For any procedure other than the three tested here, it adds
                // none.
                if (assemblyType == AssemblyType.Builders)
                {
                    if (procedureId == zalnenexSalesManId)
                    {
                        templates.Add(new MeetingDocumentTemplate
                        {
                            ActionId = Util.ConvertLongToGuid(1118),
                            DocumentId = Util.ConvertLongToGuid(461),
                            DocumentName = "Отчет КУ"
                        });
                    }
                    else if (procedureId == micexId)
                    {
                        templates.Add(new MeetingDocumentTemplate
                        {
                            ActionId = Util.ConvertLongToGuid(1126),
                            DocumentId = Util.ConvertLongToGuid(461),
                            DocumentName = "Отчет КУ"
                        });
                    }

                    else if (procedureId == vfosSpecialId)
                    {
                        templates.Add(new MeetingDocumentTemplate
                        {
                            ActionId = Util.ConvertLongToGuid(1206),
                            DocumentId = Util.ConvertLongToGuid(76),
                            DocumentName = "Отчет ВУ"
                        });
                    }

                }
            }
            else
            {
                // In this branch the ifs are not chained, so every matching id adds its own
                // templates. Document 37 is added with a different ActionId for each procedure.
                if (procedureId == zalnenexSalesManId)
                {
                    // For this procedure, three sale-proposal templates share action 1117 and are
                    // followed by the registry template with action 1114.
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1117),
                        DocumentId = Util.ConvertLongToGuid(10170),
                        DocumentName = "Предложение о порядке, сроках и условиях продажи имущества должника (аукцион)"
                    });
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1117),
                        DocumentId = Util.ConvertLongToGuid(10296),
                        DocumentName = "Предложение о порядке, сроках, условиях продажи имущества (публичное предложение)"
                    });
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1117),
                        DocumentId = Util.ConvertLongToGuid(10304),
                        DocumentName = "Предложение о порядке, сроках, условиях продажи имущества (не электронно)"
                    });

                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1114),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }

                if (procedureId == grandBidId)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1013),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }
                if (procedureId == micexId)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1314),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }
                if (procedureId == vfosSpecialId)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1217),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }
                // This procedure adds two templates: document 421 with action 1157, and the
                // registry document 37 with action 1152.
                if (procedureId == vfosFederalId)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        DocumentId = Util.ConvertLongToGuid(421),
                        ActionId = Util.ConvertLongToGuid(1157),
                        DocumentName = "Бюллетень для голосования по включению дополнительного вопроса"
                    });
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1152),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }

                if (procedureId == vfosRegionId)
                {
                    templates.Add(new MeetingDocumentTemplate
                    {
                        ActionId = Util.ConvertLongToGuid(1169),
                        DocumentId = Util.ConvertLongToGuid(37),
                        DocumentName = "Реестр кредиторов"
                    });
                }
            }
            // The serialized order is: builder-group templates first, then group-table templates,
            // then the fixed templates in the order they were added above.
            var json = JsonConvert.SerializeObject(templates);
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetTemplatesByGroup));
            log.WarnFormat("AssemblyController закончили выполнение " + nameof(GetTemplatesByGroup));
            return json;
        }
        #endregion
    }
}
