/*
 * Shows a working-calendar page in a WebBrowser inside a dialog with a Cancel button, and receives
 * the result through a ScriptBridge created for this form. The page is loaded on Load. When the
 * page submits, the bridge fills Selection, Settings and SavedSelection, raises its Completed
 * event, sets DialogResult to OK and closes the form. Cancel or Escape closes the dialog with
 * DialogResult.Cancel and leaves these fields as they were.
 */
using System;
using System.Windows.Forms;
using App.Calendar2;
using App.Clients;
using App.Resources;

namespace App.Bridge
{
  /// <summary>
  /// Пользовательский интерфейс окна рабочего календаря
  /// </summary>
  public class CalendarForm : Form
  {
    /// <summary>
    /// Filled from JSON by ScriptBridge.Submit, so it stays null unless the page has submitted.
    /// </summary>
    public RegionSelection Selection;
    /// <summary>
    /// Set to null by Submit when the page passes an empty or null saved state.
    /// </summary>
    public SavedState SavedSelection;

    /// <summary>
    /// Created in the constructor before InitializeComponents, so it already exists when Form_Load
    /// hands it to the page.
    /// </summary>
    readonly ScriptBridge actions; // ссылка на обработчик команд

    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.Button ButtonCancel;
    private System.Windows.Forms.WebBrowser WebBrowserInstance;

    /// <summary>
    /// A default instance that SerializeSettings can return before any submit; Submit replaces it
    /// with the page's own settings.
    /// </summary>
    public HtmlViewSettings Settings = new HtmlViewSettings();

    /// <summary>
    /// Конструктор - создает форму, обработчик событий и элементы управления
    /// </summary>
    public CalendarForm()
    {
      actions = new ScriptBridge(this); // обработчик событий

      InitializeComponents(); // создание элементов управления
    }


    private void Form_Load(object sender, EventArgs e)
    {
      // Runs on Load, after InitializeComponents has created WebBrowserInstance, so the browser
      // control is never null here.
      WebBrowserHelper.NavigateLocal(WebBrowserInstance, StringTable.beD(), actions);
    }

    /// <summary>
    /// Has no storage of its own: handlers are added to and removed from the bridge's Completed
    /// event, which Submit raises with Settings.ShowHeader.
    /// </summary>
    public event StatusCallback StateChanged
    {
      add { actions.Completed += value; }
      remove { actions.Completed -= value; }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    void InitializeComponents()
    {
      this.ButtonCancel =
         new System.Windows.Forms.Button();
      this.WebBrowserInstance =
         new System.Windows.Forms.WebBrowser();
      this.SuspendLayout();

      // The bottom and right anchors keep the button in the lower-right corner when the dialog is
      // resized.
      this.ButtonCancel.Anchor =
        System.Windows.Forms.AnchorStyles.Bottom |
        System.Windows.Forms.AnchorStyles.Right;
      // Together with CancelButton below, closing through this button or Escape yields Cancel;
      // only Submit sets OK.
      this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.ButtonCancel.Location = new System.Drawing.Point(797, 526);
      this.ButtonCancel.Name = StringTable.Bag();
      this.ButtonCancel.Size = new System.Drawing.Size(75, 23);
      this.ButtonCancel.TabIndex = 0;
      this.ButtonCancel.Text = StringTable.CachedString792();
      this.ButtonCancel.UseVisualStyleBackColor = true;

      // The browser is anchored on all four sides, so it grows with the form and keeps its
      // margins.
      this.WebBrowserInstance.Anchor =
            System.Windows.Forms.AnchorStyles.Top |
            System.Windows.Forms.AnchorStyles.Bottom |
            System.Windows.Forms.AnchorStyles.Left |
            System.Windows.Forms.AnchorStyles.Right;

      this.WebBrowserInstance.Location = new System.Drawing.Point(12, 12);
      this.WebBrowserInstance.MinimumSize = new System.Drawing.Size(20, 20);
      this.WebBrowserInstance.Name = StringTable.ByL();
      this.WebBrowserInstance.Size = new System.Drawing.Size(860, 508);
      this.WebBrowserInstance.TabIndex = 1;

      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.ButtonCancel;
      this.ClientSize = new System.Drawing.Size(884, 561);
      this.Controls.Add(this.WebBrowserInstance);
      this.Controls.Add(this.ButtonCancel);
      this.Font =
          new System.Drawing.Font(
              StringTable.TV(),
              8.25F,
              System.Drawing.FontStyle.Regular,
              System.Drawing.GraphicsUnit.Point,
              204);
      // Stops the user from shrinking the dialog below this size, which could otherwise collapse
      // the browser area.
      this.MinimumSize = new System.Drawing.Size(600, 300);
      this.Name = StringTable.bed();
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = StringTable.beE();
      this.Load +=
          new System.EventHandler(this.Form_Load);
      // Layout was suspended while the controls were set up; it resumes here without forcing an
      // immediate layout pass.
      this.ResumeLayout(false);
    }
  }
}
