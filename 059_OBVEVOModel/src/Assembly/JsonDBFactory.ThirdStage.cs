using System;
using System.Collections.Generic;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace OBVEVO.Model.Assembly
{
    public static partial class JsonDBFactory
    {
        /// <summary>
        /// The third-stage creditors of a meeting's participant list, as of the meeting's date:
        /// those of the second queue part, then of the first, with their claim sums.
        /// </summary>
        public static List<CreditorMember> GetCreditorsThirdStageForMembers(Guid manProcId, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение " + nameof(GetCreditorsThirdStageForMembers));
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.КонкурсныйКредитор);
            byte firstQueuePart = 1, secondQueuePart = 2, stageCode = 3;
            CreditorRegistryDS creditorRegistryDS = FillCreditorsThirdStage(manProcId, assemblyDate);
            var members = new List<CreditorMember>();
            AddCreditorsToList(CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, secondQueuePart, stageCode), members, status, manProcId, assemblyDate, stageCode, creditorRegistryDS);
            AddCreditorsToList(CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, firstQueuePart, stageCode), members, status, manProcId, assemblyDate, stageCode, creditorRegistryDS);
            log.WarnFormat("JsonDBFactory закончили выполнение " + nameof(GetCreditorsThirdStageForMembers));
            return members;
        }
    }
}
