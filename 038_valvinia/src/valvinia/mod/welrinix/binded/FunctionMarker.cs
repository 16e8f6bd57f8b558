/*
 * Turns MarkType events into datamart statistics. The constructor fixes a table from six mark
 * types to statistic sections. Mark looks up the type and sends its section through the injected
 * IDatamartSender.
 */
using valvinia.mod.welrinix.bind_gartaro;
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

            // Any MarkType missing from this table is ignored by Mark and sends nothing.
            _statisticMap = new Dictionary<MarkType, DMStatisticSections>
            {
                { MarkType.SignError, DMStatisticSections.ReskSignError },
                { MarkType.DoSigning, DMStatisticSections.ReskElectronicSign },
                { MarkType.GetCertificateList, DMStatisticSections.ReskСertificatesList },
                { MarkType.SaveToFileStorage, DMStatisticSections.ReskStoreDocuments },
                { MarkType.OpenParticipantAccount, DMStatisticSections.ReskParticipantAccount },
                { MarkType.OpenUnknownLink, DMStatisticSections.RESKOpenUnknownLink },
            };
        }

        public void Mark(MarkType markType)
        {
            if (_statisticMap.TryGetValue(markType, out DMStatisticSections statisticsTag))
            {
                // Only the section tag is sent; the second argument is always null.
                _datamartSender.DoSendStatisticToDatamart(statisticsTag, null);
            }
        }
    }
}
