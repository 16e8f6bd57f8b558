/*
 * Routes Word toolbar button clicks and combo box changes into the subclass's DoCommand. It
 * inserts merge fields and bookmarks at the selection and borders field results by whether their
 * names are known. Buttons tagged "Group.<name>…" are bucketed by name, so a click presses one and
 * releases the rest. Marks are removed before a document is saved or closed, and handler and
 * insertion errors are logged rather than rethrown.
 */
using System;
using System.Collections;

using log4net;

using System.Windows.Forms;

using Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
  public abstract class BaseWordController
  {
    /// <summary>
    /// One static logger named "BWC" is shared by every controller instance.
    /// </summary>
    public static ILog _log = log4net.LogManager.GetLogger("BWC");
    
    protected Word.Application _word;

    /// <summary>
    /// These are public so they can be attached to toolbar controls' events; the constructor binds
    /// them to BtnClick and btnComboBoxChange.
    /// </summary>
    public _CommandBarButtonEvents_ClickEventHandler Click = null;
    public _CommandBarComboBoxEvents_ChangeEventHandler Change = null;

    /// <summary>
    /// The prefix includes its dot, so the group name is the text from there to the next dot.
    /// </summary>
    public const string GroupPrefix = "Group.";
    /// <summary>
    /// CheckField combines this as "&lt;AppPrefix&gt;.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР." and treats names
    /// starting with it as valid.
    /// </summary>
    public const string CustomParamPrefix = "ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";

    /// <summary>
    /// CheckField returns one of these, and MarkValid turns each value into a border color.
    /// </summary>
    public enum ValidTypeEnum
    {
      ValidField,
      NotValidField,
      UserField
    }



    /// <summary>
    /// Values must be CommandBarButton, because InitCheckedGroups casts each one while iterating.
    /// </summary>
    public System.Collections.Hashtable Buttons;

    /// <summary>
    /// Maps a group name to an ArrayList of buttons; for example, tag "Group.Align.Left" is filed
    /// under "Align".
    /// </summary>
    private System.Collections.Hashtable CheckedGroups;

    public System.Collections.ArrayList ToolBarActions;

    /// <summary>
    /// The add-in's controller for one Word: its buttons and toggle groups start empty, and the
    /// toolbar's clicks and combo box changes come to BtnClick and btnComboBoxChange.
    /// </summary>
    protected BaseWordController(Word.Application word)
    {
      this._word = word;
      this.Buttons = new System.Collections.Hashtable();
      this.CheckedGroups = new System.Collections.Hashtable();
      this.Click = new _CommandBarButtonEvents_ClickEventHandler(this.BtnClick);
      this.Change = new _CommandBarComboBoxEvents_ChangeEventHandler(this.btnComboBoxChange);
    }

    /// <summary>
    /// Holds the exact field names CheckField accepts. It is called again on every check, so once
    /// per field during ValidateFields.
    /// </summary>
    protected abstract System.Collections.ArrayList ValidFields();

    public abstract void Loading();

    public abstract void DoCommand(string command);

    /// <summary>
    /// Updates group button states first, then passes the full tag to DoCommand. Any exception,
    /// including one from a null Tag, is logged and swallowed.
    /// </summary>
    protected void BtnClick(CommandBarButton Ctrl, ref bool CancelDefault)
    {
      try
      {
        if (Ctrl.Tag.StartsWith(BaseWordController.GroupPrefix))
        {
          this.UpdateChecked(Ctrl.Tag);
        }
        this.DoCommand(Ctrl.Tag);
      }
      catch (System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
    }

    /// <summary>
    /// The combo box's current text itself is used as the command.
    /// </summary>
    protected void btnComboBoxChange(CommandBarComboBox Ctrl)
    {
      try
      {
        this.DoCommand(Ctrl.Text);
      }
      catch (System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
    }

    public void InsertMergeField(string name)
    {
      this.InsertMergeField(name, name);
    }

    /// <summary>
    /// Adds a MERGEFIELD with command as its code at the selection, keeping formatting, and shows
    /// «title» with field codes hidden. For example, title "Client" displays as "«Client»".
    /// </summary>
    public void InsertMergeField(string title, string command)
    {
      try
      {
        object type = Word.WdFieldType.wdFieldMergeField;
        object name = command;
        object p = true;
        Word.Field field = this._word.Selection.Fields.Add(this._word.Selection.Range, ref type, ref name, ref p);
        if (field != null)
        {
          field.Result.Text = "«" + title + "»";
          field.ShowCodes = false;
        }
      }
      catch (System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
    }

    /// <summary>
    /// Same as InsertBookMarkField, except that the text of an existing bookmark named exactly name
    /// is blanked first.
    /// </summary>
    public void InsertUniqueBookMarkField(string name, string title)
    {
      try
      {
        object index = name;
        if (this._word.ActiveDocument.Bookmarks.Exists(name))
        {
          this._word.ActiveDocument.Bookmarks.Item(ref index).Range.Text = "";
        }
        object locationRange = this._word.Selection.Range;
        Word.Bookmark book1 = this._word.Selection.Bookmarks.Add(GetBookMarkName(name), ref locationRange);
        this._word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
        this._word.Selection.Bookmarks.ShowHidden = false;
        this._word.Selection.Range.Text = title;
        // Typing the title replaces the selection, so the bookmark is re-spanned over exactly the
        // title. For example, a start of 40 and title "Date" give the span 40–44.
        book1.Start = this._word.Selection.Range.Start;
        book1.End = this._word.Selection.Range.Start + title.Length;
      }
      catch (System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
    }

    public void InsertBookMarkField(string name, string title)
    {
      try
      {
        object locationRange = this._word.Selection.Range;
        Word.Bookmark book1 = this._word.Selection.Bookmarks.Add(GetBookMarkName(name), ref locationRange);
        this._word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
        this._word.Selection.Bookmarks.ShowHidden = false;
        this._word.Selection.Range.Text = title;
        book1.Start = this._word.Selection.Range.Start;
        book1.End = this._word.Selection.Range.Start + title.Length;
      }
      catch (System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
    }

    /// <summary>
    /// Draws an inset border around the text: green for a valid field, red for a field that is not
    /// valid, yellow for a user field.
    /// </summary>
    public void MarkValid(Word.Font font, BaseWordController.ValidTypeEnum validType)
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

    /// <summary>
    /// Removes only the line style, leaving the color MarkValid set.
    /// </summary>
    public void ClearValid(Word.Font font)
    {
      font.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleNone;
    }

    /// <summary>
    /// Tests run in order: exact match in ValidFields, the custom-parameter prefix, then any
    /// AppPrefix start. Anything else, and any exception, yields UserField. With AppPrefix "R", an
    /// unlisted "R.X" is NotValidField and "Total" is UserField.
    /// </summary>
    public BaseWordController.ValidTypeEnum CheckField(string value)
    {
      try
      {
        if (this.ValidFields().Contains(value))
        {
          return BaseWordController.ValidTypeEnum.ValidField;
        }
        else if (value.StartsWith(String.Format("{0}.{1}.", PluginConfig.TheInstance.AppPrefix, BaseWordController.CustomParamPrefix)))
        {
          return BaseWordController.ValidTypeEnum.ValidField;
        }
        else if (value.StartsWith(PluginConfig.TheInstance.AppPrefix))
        {
          return BaseWordController.ValidTypeEnum.NotValidField;
        }
      }
      catch(System.Exception exp)
      {
        _log.Error(exp.Message, exp);
      }
      return BaseWordController.ValidTypeEnum.UserField;
    }

    /// <summary>
    /// Each field is marked by the name MSWordEditor.GetFieldName returns for it.
    /// </summary>
    public void ValidateFields()
    {
      foreach (Word.Field field in this._word.ActiveDocument.Fields)
      {
        // Проверка МЕТОК
        this.MarkValid(field.Result.Font, this.CheckField(MSWordEditor.GetFieldName(field)));
      }
    }

    /// <summary>
    /// This takes the document as an argument because the event handlers receive it from Word
    /// instead of using ActiveDocument.
    /// </summary>
    public void ClearMarkFields(Word.Document Doc)
    {
      foreach (Word.Field field in Doc.Fields)
      {
        // Проверка МЕТОК
        this.ClearValid(field.Result.Font);
      }
    }

    /// <summary>
    /// Marks are stripped before close and save so the validation borders are not stored in the
    /// file.
    /// </summary>
    internal void m_Word_DocumentBeforeClose(Word.Document Doc, ref bool Cancel)
    {
      ClearMarkFields(Doc);
    }

    internal void m_Word_DocumentBeforeSave(Word.Document Doc, ref bool SaveAsUI, ref bool Cancel)
    {
      ClearMarkFields(Doc);
    }

    /// <summary>
    /// Counts bookmarks whose names start with name, then raises the count until name+count is
    /// free. With "Sum" and "Sum2" present the count is 2; "Sum2" exists, so the result is "Sum3".
    /// With no match the bare name is returned.
    /// </summary>
    private string GetBookMarkName(string name)
    {
      int ind = 0;
      foreach (object book in this._word.ActiveDocument.Bookmarks)
      {
        if (((Word.Bookmark)book).Name.StartsWith(name))
          ind++;
      }
      while (ind > 0 && this._word.ActiveDocument.Bookmarks.Exists(name + ind.ToString()))
        ind++;
      return (ind == 0 ? name : name + ind.ToString());
    }

    /// <summary>
    /// Run this after Buttons is filled, because UpdateChecked only affects groups built here.
    /// </summary>
    public void InitCheckedGroups()
    {
      foreach (CommandBarButton btn in this.Buttons.Values)
      {
        if (btn.Tag.StartsWith(BaseWordController.GroupPrefix))
        {
          string[] parts = btn.Tag.Split('.');
          if (!this.CheckedGroups.ContainsKey(parts[1]))
          {
            this.CheckedGroups.Add(parts[1], new System.Collections.ArrayList());
          }
          (this.CheckedGroups[parts[1]] as ArrayList).Add(btn);
        }
      }
    }

    /// <summary>
    /// Only the button whose tag equals command is left down. A command without a dot throws on
    /// parts[1].
    /// </summary>
    public void UpdateChecked(string command)
    {
      string[] parts = command.Split('.');
      if (this.CheckedGroups.ContainsKey(parts[1]))
      {
        foreach (CommandBarButton btn in this.CheckedGroups[parts[1]] as ArrayList)
        {
          btn.State = ((command == btn.Tag) ? MsoButtonState.msoButtonDown : MsoButtonState.msoButtonUp);
        }
      }
    }
  }
}
