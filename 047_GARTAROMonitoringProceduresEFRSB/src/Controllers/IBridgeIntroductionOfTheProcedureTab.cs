using OBVEVO.Domain.Interfaces;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using System.Windows.Forms;
using OBVEVO.Domain;
using OBVEVO.Common;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers
{
    /// <summary>
    /// Extends the data mart statistics with publishing a register notice for the filtered
    /// procedures.
    /// </summary>
    public interface IBridgeIntroductionOfTheProcedureTab : IDataMartStatistic
    {
        /// <summary>
        /// Опубликовать сообщение
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <param name="owner">Форма, которая будет владельцем сообщений</param>
        /// <returns></returns>
        bool DoMessageEfrsb(QueryInfo query, IWin32Window owner = null);
    }
}
