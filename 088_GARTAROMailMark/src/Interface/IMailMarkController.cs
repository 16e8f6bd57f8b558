using GARTARO.MailMark.Model;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GARTARO.MailMark.Interface
{
    /// <summary>
    /// Public API for configuring marks and for setting them on incoming mail.
    /// </summary>
    public interface IMailMarkController
    {
        IEnumerable<MailMarkModel> GetMarks(bool isOnlyNamed = true);

        /// <summary>
        /// Открытие формы с диалогом для настройки отметок.
        /// </summary>
        /// <param name="gartaroWebFormPath">Путь к директории с веб-формами</param>
        /// <param name="owner">Владелец</param>
        /// <returns>Success|Cancel</returns>
        bool OpenMarkListForm(string gartaroWebFormPath, IWin32Window owner = null);

        /// <summary>
        /// The same mark is applied to every id. Failures are logged and rolled back rather than
        /// thrown.
        /// </summary>
        void AddMarkToMails(IEnumerable<Guid> mailIds, short markId);

        void ClearMarks(IEnumerable<Guid> mailIds);

        /// <summary>
        /// Marks whose name ends up empty are also cleared from all mail records.
        /// </summary>
        void UpdateMarks(IEnumerable<MailMarkModel> markModels);

        /// <summary>
        /// Can be null, in which case no statistics are reported.
        /// </summary>
        Action<MarkStatisticSection> SendStatistic { get; }
    }
}
