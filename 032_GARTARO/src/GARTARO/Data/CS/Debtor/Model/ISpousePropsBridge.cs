/*
 * Supplies the spouse card with a statistics sink and a document scan controller bound to one
 * spouse.
 */
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Interfaces;
using GARTARO.FileStore.Core.Controllers;

namespace GARTARO.Data.CS.Debtor.Model
{
    public interface ISpousePropsBridge
    {
        IDataMartStatistic GetDatamartStatisticsBridge();
        SpouseDocScanController GetSpouseDocScanController(Spouse spouse);
    }
}
