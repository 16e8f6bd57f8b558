using OBVEVO.Domain.Interfaces;
using OBVEVO.Domain.CreditorClaim;
using System;
using System.Windows.Forms;
using GARTARO.MonitoringProcedures.CreditorClaim.Models;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Interfaces
{
    /// <summary>
    /// Window-facing surface of the creditor claims tab, kept apart from the data access contract
    /// so the tab logic can be driven without real forms. It also carries the statistics members
    /// inherited from IDataMartStatistic. Every dialog takes an optional owner; when it is null the
    /// dialog has no parent window to be modal to. OpenClaimProps returns true only for Save and
    /// false for Cancel, so callers should reload the list only on true. OpenRevocationMark returns
    /// null rather than a ClaimReviewSent value when the form is cancelled, so callers must test
    /// HasValue before reading the change type. AboutReceiving and AboutInclusion report through
    /// their bool results whether the information window was actually shown.
    /// </summary>
    public interface IBridgeCreditorClaimTab : IDataMartStatistic
    {
        /// <summary>
        /// Вывод подсказки пользователю.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        void AlertInfo(string message, IWin32Window owner = null);
        /// <summary>
        ///  Вывод окна с выбором Да / Нет.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        /// <returns>Возвращает true если нажато Да, иначе false.</returns>
        bool OkCancel(string message, IWin32Window owner = null);

        /// <summary>
        /// Открыть окно редактирования свойств.
        /// </summary>
        /// <param name="item">Информация о записи для которой открывается окно
        /// свойств требования кредитора.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        /// <returns>Возвращает true если была закрыта форма посредством нажатия кнопки Сохранить, 
        /// false если была закрыта форма посредством нажатия кнопки Отмена.</returns>
        bool OpenClaimProps(TabItemInfo item, IWin32Window owner = null);

        /// <summary>
        /// Открыть окно отметок об отзыве требования.
        /// </summary>
        /// <param name="claimId">Идентификатор требования кредитора.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        /// <returns>Возвращает тип изменений.Если форма была закрыта посредством нажатия 
        /// кнопки Отмена, то возвращает ноль.</returns>
        ClaimReviewSent? OpenRevocationMark(Guid claimId, IWin32Window owner = null);

        /// <summary>
        /// Открыть и закрыть окно с информацией почему требования кредиторов не попали.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        /// <returns>Возвращает true, если информация была открыта, в противном
        /// случае возвращает false.</returns>
        bool AboutReceiving(QueryInfo query, IWin32Window owner = null);

        /// <summary>
        /// Открыть окно с информацией включены ли в РТК требования 
        /// по которым закрыта оферта.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        /// <returns>Возвращает true, если информация была открыта, в противном
        /// случае возвращает false.</returns>
        bool AboutInclusion(QueryInfo query, IWin32Window owner = null);

        /// <summary>
        /// Открыть окно выбора требования кредитора для ЕФРСБ.
        /// </summary>
        /// <param name="owner">Родительское окно для модального отображения.</param>
        void OpenCreditorSelectForEfsrb(IWin32Window owner = null);
    }
}
