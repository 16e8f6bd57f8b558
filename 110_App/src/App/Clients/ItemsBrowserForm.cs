/*
 * Dialog that shows a list of property records in an embedded browser page, with OK and Cancel
 * buttons below it. Records are cloned in through SetItems and cloned out through CopyItemsTo,
 * both also reachable through IPropertyExporter. On load the page is started with a ScriptBridge2,
 * from which it reads the items and settings as JSON. When the form closes, a function in the page
 * is invoked, and a non-null result is deserialized to replace the items list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Web.Script.Serialization;
using gartaro.datamart;
using App.Bridge;
using App.Resources;
using System.Web;

namespace App.Clients
{
	public class ItemsBrowserForm : System.Windows.Forms.Form, IPropertyExporter
	{
		private IContainer components;

		private Button okButton;

		private Button cancelButton;

		private WebBrowser webBrowser;

		public StaticHtmlSettings settings = new StaticHtmlSettings();
		internal List<Efrsb_property_class> items = new List<Efrsb_property_class>();

		public ItemsBrowserForm()
		{
			InitializeComponent();
		}

		private void ItemsBrowserForm_Load(object sender, EventArgs e)
		{
			StaticHtmlControl.Start(webBrowser, StringTable.dTF(), new ScriptBridge2(this));
		}

		public void SetItems(IList<Efrsb_property_class> source)
		{
			// Each record goes through Clone(), so the form keeps its own list apart from the
			// caller's.
			items.Clear();
			foreach (Efrsb_property_class item in source)
			{
				items.Add(item.Clone());
			}
		}

		public void CopyItemsTo(List<Efrsb_property_class> target)
		{
			// The target's previous contents are discarded; it ends up holding exactly the form's
			// records, again passed through Clone().
			target.Clear();
			foreach (Efrsb_property_class item in items)
			{
				target.Add(item.Clone());
			}
		}

		/// <summary>
		/// With a List argument, overload resolution through the interface picks the copying-out
		/// overload, because List is more specific than IList.
		/// </summary>
		void IPropertyExporter.Export(IList<Efrsb_property_class> source)
		{
			SetItems(source);
		}

		void IPropertyExporter.Export(List<Efrsb_property_class> target)
		{
			CopyItemsTo(target);
		}

		private void ItemsBrowserForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// DialogResult is not checked here, so a close through the Cancel button also takes
			// the page's result.
			if (!e.Cancel)
			{
				object obj = webBrowser.Document.InvokeScript(StringTable.dTf());
				JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
				if (obj != null)
				{
					string input = obj.ToString();
					items = javaScriptSerializer.Deserialize<List<Efrsb_property_class>>(input);
				}
			}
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
			okButton = new System.Windows.Forms.Button();
			cancelButton = new System.Windows.Forms.Button();
			webBrowser = new System.Windows.Forms.WebBrowser();
			SuspendLayout();
			okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			okButton.DialogResult = DialogResult.OK;
			okButton.Location = new Point(836, 426);
			okButton.Name = StringTable.dTG();
			okButton.Size = new Size(75, 23);
			okButton.TabIndex = 0;
			okButton.Text = StringTable.BHy();
			okButton.UseVisualStyleBackColor = true;
			cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			cancelButton.DialogResult = DialogResult.Cancel;
			cancelButton.Location = new Point(917, 426);
			cancelButton.Name = StringTable.Bag();
			cancelButton.Size = new Size(75, 23);
			cancelButton.TabIndex = 1;
			cancelButton.Text = StringTable.CachedString792();
			cancelButton.UseVisualStyleBackColor = true;
			webBrowser.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			webBrowser.Location = new Point(12, 12);
			webBrowser.MinimumSize = new Size(20, 20);
			webBrowser.Name = StringTable.ByL();
			webBrowser.Size = new Size(980, 408);
			webBrowser.TabIndex = 2;
			this.AcceptButton = okButton;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = cancelButton;
			ClientSize = new Size(1004, 461);
			Controls.Add(webBrowser);
			Controls.Add(cancelButton);
			Controls.Add(okButton);
			MinimumSize = new Size(1020, 500);
			Name = StringTable.dTg();
			ShowIcon = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = StringTable.dTH();
			FormClosing += ItemsBrowserForm_FormClosing;
			Load += ItemsBrowserForm_Load;
			ResumeLayout(false);
		}
	}
}
