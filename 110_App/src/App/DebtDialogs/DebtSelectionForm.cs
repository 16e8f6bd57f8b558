/*
 * Shows a browser page listing debtor records to pick from and takes the choice back through
 * public methods of this COM-visible class. GetRoute turns the rows given to the constructor into
 * JSON triples of a false flag, a display line and the RecordId. GetUrl returns the title passed
 * in. SetRoute stores the picked value in SelectedValue and closes with DialogResult.OK.
 * InitComponents sizes the window for DPI, starting from 747×370.
 */
namespace App.DebtDialogs;

using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Bankruptcy.Core;
using App.Views;
using App.Resources;
using App.DocumentScanning;
using CreditorRegistry;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Web;
using System.Web.Script.Serialization;
using System.Windows.Forms;

[ComVisible(true)]
public class DebtSelectionForm : BrowserFormBase, IRoutingClient
{
    private static readonly ILog log = LogManager.GetLogger(typeof(DebtSelectionForm));
    private readonly JavaScriptSerializer jscript = new JavaScriptSerializer();
    private readonly Guid persId = Guid.Empty;
    /// <summary>
    /// Holds the caller's list reference, read on each GetRoute call.
    /// </summary>
    private List<DebtorsDataSet.DebtorsRow> docList;
    private IContainer components;

    public string Comment = string.Empty;
    
    private string title = string.Empty;
    /// <summary>
    /// Stays empty unless SetRoute runs before the form closes.
    /// </summary>
    public string SelectedValue = string.Empty;

    public DebtSelectionForm(
        Guid personId, 
        string title,
        List<DebtorsDataSet.DebtorsRow> listDocs
     )
    {
        InitializeComponent();
        InitComponents();

        persId = personId;
        this.title = title;
        docList = listDocs;
    }

    private void InitComponents()
    {
        int defWidth = 747;
        int defHeight = 370;

        ClientSize = new Size(defWidth, defHeight);
        float dpiXRatio = 1;
        float dpiYRatio = 1;
        const float defDpi = 96f;

        using (Graphics g = this.CreateGraphics())
        {
            dpiXRatio = g.DpiX / defDpi;
            dpiYRatio = g.DpiY / defDpi;
        }
        // At 120 DPI (ratio 1.25) a height of 370 becomes about 463.
        Scale(new SizeF(dpiXRatio, dpiYRatio));

        System.Drawing.Rectangle workingRectangle = Screen.PrimaryScreen.WorkingArea;
        int maxHeight = (int)(workingRectangle.Height * 0.8);
        int maxWidth = (int)(workingRectangle.Width * 0.8);

        // The clamp to 80% of the working area applies only when the DPI ratio is above 1.
        if (dpiYRatio > 1 && Height > maxHeight)
        {
            Height = maxHeight;
            Top = 0;
        }

        if (dpiXRatio > 1 && Width > maxWidth)
        {
            Width = maxWidth;
            Left = 0;
        }
        ResumeLayout(false);
    }

    public string GetRoute()
    {
        List<object> list = new List<object>();
        foreach (DebtorsDataSet.DebtorsRow t3 in docList)
        {
            string text = string.Empty;
            // For example, Balance 1200 with a date and a phone gives "1200 " + DatePrefix() +
            // date + ", " + phone. Missing fields are skipped, and email comes last.
            text = text + t3.Balance + " ";
            if (!t3.IsCreatedDateNull())
            {
                text = text + StringTable.DatePrefix() + t3.CreatedDate.ToShortDateString();
            }
            if (!t3.IsPhoneNull())
            {
                text = text + ", " + t3.Phone;
            }
            if (!t3.IsEmailNull())
            {
                text = text + ", " + t3.Email;
            }
            var record = new Triple<bool, string, Guid>(false, text, t3.RecordId);
            list.Add(record);
        }
        var json = jscript.Serialize(list);
        return json;
    }

    public string GetUrl()
    {
        return this.title;
    }

    public void SetRoute(string perItem)
    {

        // The page's value is stored unparsed.
        this.SelectedValue = perItem;
        DialogResult = DialogResult.OK;
        this.Close();

    }

    private void OnFormLoad(object sender, EventArgs _)
    {
        browser.Navigate(AppPaths.DebtSelectionPagePath());
        base.HookContextMenu();
        this.LogInfo(Text);
    }
    private void OnFormClosing(object sender, FormClosingEventArgs _)
    {
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
        this.SuspendLayout();
        this.AutoScaleDimensions = new SizeF(96F, 96F);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.Font = new Font(StringTable.DefaultFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.Location = new Point(0, 0);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringTable.DebtSelectionFormName();
        this.StartPosition = FormStartPosition.CenterParent;
        this.Text = StringTable.DebtFormTitle();
        this.FormClosing += new FormClosingEventHandler(this.OnFormClosing);
        this.Load += new EventHandler(this.OnFormLoad);
        this.ResumeLayout(false);
    }
}
