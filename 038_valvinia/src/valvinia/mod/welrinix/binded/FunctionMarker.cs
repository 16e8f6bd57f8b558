using valvinia.mod.welrinix.bind_ama;
using Interop.Datamart;
using System.Collections.Generic;

namespace valvinia.mod.welrinix.binded
{
    public class FunctionMarker : IFunctionMarker
    {
        private readonly IDatamartSender _datamartSender;

        private readonly Dictionary<MarkType, DMStatisticSections> _statisticMap;

        public FunctionMarker(IDatamartSender datamartSender)
        {
            _datamartSender = datamartSender;

            // Only these six mark types are reported; any other mark type is silently ignored by
            // Mark.
            _statisticMap = new Dictionary<MarkType, DMStatisticSections>
            {
                { MarkType.Section2, DMStatisticSections.ДС_BuildingPrivatization_PreExam_TECH },
                { MarkType.Section3, DMStatisticSections.ДС_BuildingPrivatization_PreExamRej_TECH },
                { MarkType.Section4, DMStatisticSections.ДС_BuildingPrivatization_PaymentRequisites_TECH },
                { MarkType.Section7, DMStatisticSections.ДС_BuildingPrivatization_PassageOrder_TECH },
                { MarkType.Section10, DMStatisticSections.ДС_BuildingPrivatization_Distribution_TECH },
                { MarkType.Additional, DMStatisticSections.ДС_BuildingPrivatization_SalesInvites_TECH },
            };
        }

        public void Mark(MarkType markType)
        {
            // An unmapped mark type sends nothing, so adding a new MarkType needs a matching entry
            // here to be counted.
            if (_statisticMap.TryGetValue(markType, out DMStatisticSections statisticsTag))
            {
                // No extra payload is sent with the statistic, only the section tag.
                _datamartSender.DoSendStatisticToDatamart(statisticsTag, null);
            }
        }
    }
}
