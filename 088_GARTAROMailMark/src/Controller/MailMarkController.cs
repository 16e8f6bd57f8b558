/*
 * Wraps MailMarkDAO behind IMailMarkController so callers can read marks, set or clear a mark on
 * mail records, save edited marks and open the web-based mark editor dialog. The optional
 * connection is handed to the DAO, which is created on first use and reused afterwards. The
 * statistics callback is only stored here; the editor's script bridge invokes it when a save adds
 * a mark or changes a color.
 */
using GARTARO.MailMark.Data;
using GARTARO.MailMark.Forms;
using GARTARO.MailMark.Interface;
using GARTARO.MailMark.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.MailMark.Controller
{
    internal class MailMarkController : IMailMarkController
    {
        private readonly IDbConnection _connection;

        private MailMarkDAO _dao;

        public MailMarkController(IDbConnection connection = null, Action<MarkStatisticSection> sendStatisticAction = null)
        {
            _connection = connection;
            SendStatistic = sendStatisticAction;
        }

        /// <summary>
        /// Created on first access and kept, so every call goes through one DAO bound to the same
        /// connection.
        /// </summary>
        public MailMarkDAO MailMarkDAO => _dao ?? (_dao = new MailMarkDAO(_connection));
        public Action<MarkStatisticSection> SendStatistic { get; private set; }

        public IEnumerable<MailMarkModel> GetMarks(bool isOnlyNamed = true) => MailMarkDAO.GetAll(isOnlyNamed);

        public bool OpenMarkListForm(string gartaroWebFormPath, IWin32Window owner = null)
        {
            // Passes every mark, unnamed ones included, so the editor also lists marks that have
            // no name yet; the dialog returns OK only after its Save has run.
            var allMarks = MailMarkDAO.GetAll(false);
            using (var form = new MailInMarkForm(gartaroWebFormPath, this, allMarks.ToArray()))
            {
                if (form.ShowDialog(owner) == DialogResult.OK)
                {
                    return true;
                }
                return false;
            }
        }

        public void AddMarkToMails(IEnumerable<Guid> mailId, short markId)
            => MailMarkDAO.AddMarkToMails(mailId, markId);

        public void ClearMarks(IEnumerable<Guid> mailId)
            => MailMarkDAO.ClearMarks(mailId);

        public void UpdateMarks(IEnumerable<MailMarkModel> markModels)
        {
            MailMarkDAO.UpdateMarks(markModels);
            // Marks saved with a null or empty name count as removed: after the update, mail
            // records still pointing at them have code_mark cleared, e.g. saving {2, ""} sets
            // code_mark to NULL wherever it was 2. The two steps run in separate transactions.
            var itemsForRemove = markModels
                .Where(t => string.IsNullOrEmpty(t.Name))
                .Select(t => t.CodeNumber);
            MailMarkDAO.RemoveMailLinks(itemsForRemove);
        }
    }
}
