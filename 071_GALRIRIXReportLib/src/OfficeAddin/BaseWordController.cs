/*
 * Base for a Word add-in controller that turns toolbar clicks and combo changes into string
 * commands, inserts merge fields and bookmarks at the current selection, and colors field borders
 * by whether the field name is known. Subclasses supply Loading, DoCommand and the ValidFields
 * list. ToolBarHelper attaches the Click and Change delegates to the controls it builds.
 * InitCheckedGroups must run after Buttons is filled; it groups the buttons whose tag starts with
 * GroupPrefix, so that BtnClick can keep one button per group pressed. The event handlers and
 * insert methods catch and log exceptions instead of throwing them.
 */
using System;
using System.Collections;
using Element = GALRIRIX.ReportLib.IElement;
using Document = GALRIRIX.ReportLib.IDocument;

using System.Text.RegularExpressions;
using log4net;
using GALRIRIX.ReportLib;

using Word = Microsoft.Office.Interop.Word;
using Office = Microsoft.Office.Core;


namespace GALRIRIX.ReportLib.OfficeAddin
{
    public abstract class BaseWordController
    {
        protected Word.Application _word;

        /// <summary>
        /// These are the handlers ToolBarHelper attaches to each button's Click and each combo's
        /// Change; BtnClick and btnComboBoxChange have matching signatures.
        /// </summary>
        public Office._CommandBarButtonEvents_ClickEventHandler Click;
        public Office._CommandBarComboBoxEvents_ChangeEventHandler Change;

        public enum ValidTypeEnum
        {
            ValidField,
            NotValidField,
            UserField
        }

        /// <summary>
        /// A single static logger named "BWC" is shared by every controller instance.
        /// </summary>
        public static log4net.ILog _log = log4net.LogManager.GetLogger("BWC");

        public BaseWordController()
        {
        }

        public abstract void Loading();

        public abstract void DoCommand(string command);
        protected abstract ArrayList ValidFields();

        /// <summary>
        /// A tag such as Group.Mode.Edit puts a button into a radio-style group, and the second
        /// dot-separated part, here Mode, is the group key.
        /// </summary>
        public const string GroupPrefix = "Group.";
        /// <summary>
        /// Maps a command tag to its CommandBarButton; InitCheckedGroups reads its values.
        /// </summary>
        public Hashtable Buttons;
        /// <summary>
        /// Maps a group key to the ArrayList of buttons in that group; it is built by
        /// InitCheckedGroups.
        /// </summary>
        private Hashtable CheckedGroups;
        public ArrayList ToolBarActions;


        /// <summary>
        /// A group button first updates the pressed states of its group, and then its tag runs as a
        /// command. Exceptions are logged here so that none propagate back into the Office event
        /// call.
        /// </summary>
        protected void BtnClick(Office.CommandBarButton Ctrl, ref bool CancelDefault)
        {
            try
            {
                if (Ctrl.Tag.StartsWith(GroupPrefix))
                {
                    UpdateChecked(Ctrl.Tag);
                }
                DoCommand(Ctrl.Tag);
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
        }

        protected void btnComboBoxChange(Office.CommandBarComboBox Ctrl)
        {
            try
            {
                DoCommand(Ctrl.Text);
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
        }

        public void InsertMergeField(string name)
        {
            InsertMergeField(name, name);
        }

        /// <summary>
        /// Adds a MERGEFIELD whose code holds command, then overwrites the displayed result with
        /// the title in guillemets and hides the codes. For example, ("Client name", "Client")
        /// shows «Client name» while the field code keeps Client.
        /// </summary>
        public void InsertMergeField(string title, string command)
        {
            try
            {
                object field = Word.WdFieldType.wdFieldMergeField;
                object text = command;
                object preserveFormatting = true;
                Word.Field f = _word.Selection.Fields.Add(_word.Selection.Range, ref field, ref text, ref preserveFormatting);
                if (f != null)
                {
                    f.Result.Text = @"«" + title + @"»";
                    f.ShowCodes = false;
                }
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
        }

        public void InsertUniqueBookMarkField(string name, string title)
        {
            try
            {
                object n = name;
                // If a bookmark with exactly this name exists, its text is emptied before the new
                // bookmark is added; the new name still comes from GetBookMarkName.
                if (_word.ActiveDocument.Bookmarks.Exists(name))
                {
                    _word.ActiveDocument.Bookmarks.Item(ref n).Range.Text = "";
                }
                object range = _word.Selection.Range;
                Word.Bookmark bm = _word.Selection.Bookmarks.Add(GetBookMarkName(name), ref range);
                _word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
                _word.Selection.Bookmarks.ShowHidden = false;

                // The title replaces the selection, and the bookmark is then set to cover
                // title.Length characters from the selection start, so a start of 40 and the title
                // "Total" give 40 to 45.
                _word.Selection.Range.Text = title;
                bm.Start = _word.Selection.Range.Start;
                bm.End = _word.Selection.Range.Start + title.Length;
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        /// Same steps as InsertUniqueBookMarkField, but any existing bookmark of that name keeps
        /// its text.
        /// </summary>
        public void InsertBookMarkField(string name, string title)
        {
            try
            {
                object range = _word.Selection.Range;
                Word.Bookmark bm = _word.Selection.Bookmarks.Add(GetBookMarkName(name), ref range);
                _word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
                _word.Selection.Bookmarks.ShowHidden = false;

                _word.Selection.Range.Text = title;
                bm.Start = _word.Selection.Range.Start;
                bm.End = _word.Selection.Range.Start + title.Length;
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        /// Draws an inset border around the font: green for a known field, red for an unknown one
        /// that carries the app prefix, and yellow for any other user field.
        /// </summary>
        public void MarkValid(Word.Font font, ValidTypeEnum validType)
        {
            font.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleInset;
            switch (validType)
            {
                case ValidTypeEnum.ValidField:
                    font.Borders.OutsideColor = Word.WdColor.wdColorGreen;
                    break;
                case ValidTypeEnum.NotValidField:
                    font.Borders.OutsideColor = Word.WdColor.wdColorRed;
                    break;
                case ValidTypeEnum.UserField:
                    font.Borders.OutsideColor = Word.WdColor.wdColorYellow;
                    break;
            }
        }

        public void ClearValid(Word.Font font)
        {
            font.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleNone;
        }

        /// <summary>
        /// Order matters: membership in ValidFields wins, then the AppPrefix test decides, and
        /// anything else, including a failure in either test, counts as UserField.
        /// </summary>
        public ValidTypeEnum CheckField(string value)
        {
            try
            {
                if (ValidFields().Contains(value))
                {
                    return ValidTypeEnum.ValidField;
                }
                else if (value.StartsWith(PluginConfig.TheInstance.AppPrefix))
                {
                    return ValidTypeEnum.NotValidField;
                }
            }
            catch (Exception ex)
            {
                _log.Error(ex.Message, ex);
            }
            return ValidTypeEnum.UserField;
        }

        public void ValidateFields()
        {
            foreach (Word.Field field in _word.ActiveDocument.Fields)
            {
                MarkValid(field.Result.Font, this.CheckField(MSWordEditor.GetFieldName(field)));
            }
        }

        public void ClearMarkFields(Word.Document Doc)
        {
            foreach (Word.Field field in Doc.Fields)
            {
                ClearValid(field.Result.Font);
            }
        }

        /// <summary>
        /// Both Word event handlers strip the validation borders, so they are not left in a
        /// document that is being closed or saved.
        /// </summary>
        private void m_Word_DocumentBeforeClose(Word.Document Doc, ref bool Cancel)
        {
            ClearMarkFields(Doc);
        }

        private void m_Word_DocumentBeforeSave(Word.Document Doc, ref bool SaveAsUI, ref bool Cancel)
        {
            ClearMarkFields(Doc);
        }

        /// <summary>
        /// Counts the bookmarks whose name starts with name, and if there are any, tries name+count
        /// upward until a free one is found. With Total and Total1 present, count is 2 and Total2
        /// is returned; with none present, name itself is returned.
        /// </summary>
        private string GetBookMarkName(string name)
        {
            int count = 0;
            foreach (Word.Bookmark bm in _word.ActiveDocument.Bookmarks)
            {
                if (bm.Name.StartsWith(name))
                {
                    count++;
                }
            }
            while (count > 0 && _word.ActiveDocument.Bookmarks.Exists(name + count.ToString()))
            {
                count++;
            }
            return count == 0 ? name : name + count.ToString();
        }

        public void InitCheckedGroups()
        {
            foreach (Office.CommandBarButton actionBtn in Buttons.Values)
            {
                if (actionBtn.Tag.StartsWith(GroupPrefix))
                {
                    // Group.Mode.Edit splits into Group, Mode and Edit, so the button goes into
                    // the list under Mode.
                    string[] val = actionBtn.Tag.Split('.');
                    if (!CheckedGroups.ContainsKey(val[1]))
                    {
                        CheckedGroups.Add(val[1], new ArrayList());
                    }
                    (CheckedGroups[val[1]] as ArrayList).Add(actionBtn);
                }
            }
        }

        /// <summary>
        /// Only the button whose tag equals command is set down, and the rest of its group are set
        /// up. The command must contain a dot, because the group key is read from its second part.
        /// </summary>
        public void UpdateChecked(string command)
        {
            string[] val = command.Split('.');
            if (CheckedGroups.ContainsKey(val[1]))
            {
                foreach (Office.CommandBarButton actionBtn in (CheckedGroups[val[1]] as ArrayList))
                {
                    actionBtn.State = (actionBtn.Tag == command) ? Microsoft.Office.Core.MsoButtonState.msoButtonDown : Microsoft.Office.Core.MsoButtonState.msoButtonUp;
                }
            }
        }
    }
}
