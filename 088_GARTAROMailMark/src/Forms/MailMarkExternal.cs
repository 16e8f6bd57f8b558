/*
 * Script bridge between the mark editor page and the controller: the page reads the marks as JSON,
 * sends edited marks back as JSON and can close the dialog. Save compares the edit with the cached
 * Content, stores only changed marks, fires the statistics callback and sets the dialog result to
 * OK, which ends the modal dialog.
 */
using GARTARO.MailMark.Interface;
using GARTARO.MailMark.Model;
using Newtonsoft.Json;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.MailMark.Forms
{
    [ComVisible(true)]
    public class MailMarkExternal
    {
        private readonly Form _form;
        private readonly IMailMarkController _controller;
        private MailMarkModel[] _content;

        internal MailMarkModel[] Content
        {
            get
            {
                // A null cache means lazy loading: the first read fetches all marks, named or not,
                // from the controller.
                if (_content is null)
                    _content = _controller.GetMarks(false).ToArray();
                return _content;
            }
            set => _content = value;
        }

        public MailMarkExternal(Form form, IMailMarkController controller, MailMarkModel[] content = null)
        {
            _form = form;
            _controller = controller;
            Content = content;
        }

        public string GetViewContent() => JsonConvert.SerializeObject(Content);

        public void Save(string marksJson)
        {
            var newMarks = JsonConvert.DeserializeObject<IEnumerable<MailMarkModel>>(marksJson);
            var list = new List<MailMarkModel>();

            var isNewMark = false;
            var isChangeColor = false;

            foreach (var mark in newMarks)
            {
                // Names are trimmed, so a whitespace-only name becomes empty and that mark's mail
                // links are cleared once it is saved.
                mark.Name = mark.Name?.Trim();
                var oldMark = Content.FirstOrDefault(t => t.CodeNumber == mark.CodeNumber);
                if (oldMark != null)
                {
                    if (oldMark.Name != mark.Name)
                    {
                        // A new mark is counted only when an empty name becomes non-empty, e.g.
                        // old {3, ""} and new {3, " Draft "} gives Name "Draft" and sets
                        // isNewMark.
                        if (!isNewMark && string.IsNullOrEmpty(oldMark.Name) && !string.IsNullOrEmpty(mark.Name))
                            isNewMark = true;
                    }
                    if (!isChangeColor && oldMark.ColorCode != mark.ColorCode)
                        isChangeColor = true;

                    if (oldMark.Name != mark.Name || oldMark.ColorCode != mark.ColorCode)
                        list.Add(mark);
                }
            }

            // Each statistic fires at most once per Save, however many marks changed.
            if (isNewMark)
                _controller.SendStatistic?.Invoke(MarkStatisticSection.AddNewMark);
            if (isChangeColor)
                _controller.SendStatistic?.Invoke(MarkStatisticSection.ChangeColor);

            if (list.Count > 0)
            {                
                _controller.UpdateMarks(list);
            }
            // The cache becomes the whole submitted set, including unchanged marks.
            Content = newMarks.ToArray();
            _form.DialogResult = DialogResult.OK;
        }

        public void Close() => _form.Close();
    }
}
