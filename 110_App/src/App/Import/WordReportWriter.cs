/*
 * Fills a copied template through a DocumentManager. Open sets a temporary path, copies the
 * template and loads the item index. It then walks the target's child nodes, setting an uppercase
 * item description for each node's title and field and recursing into the nodes from GetErrors.
 * The inherited bool TryFinish is checked between stages, and the hiding TryFinish and
 * BuildFullName stop once Status.Validate() reports true.
 */
namespace App.Import
{
	using System;
	using System.Data;
	using System.Xml.Xsl;
	using App.Adapters;
	using App.Appointments;
	using App.Elements;
	using App.Resources;

	public class WordReportWriter:ReportBase, IDocumentLoader
	{
		protected DocumentManager documentWriter;

		public WordReportWriter()
		{
			documentWriter = new DocumentManager();
			Output = documentWriter;
		}

		public void Attach(IComNode target, IEventSource status)
		{
			this.Target = target;
			this.Status = status;
			// Reserves one step per child for the Close in BuildFullName, plus one for the Close
			// in Open.
			Status.SelectIndex(Target.GetChildren().Count + 1);
		}

		public void Detach()
		{
			this.Load(string.Empty);
		}

		public void Load(string fileName)
		{
			this.Open(fileName, true);
		}

		public void Open(string fileName, bool show)
		{
			try
			{
				if (base.TryFinish())
					return;

				Target.A(XmlReport.CreateTempPath(StringTable.bkJ(), StringTable.bkJ()));
				documentWriter.CopyTemplate(Target.b(), Target.a(), fileName);

				if (base.TryFinish())
					return;

				documentWriter.LoadItemIndex();
				
				if (base.TryFinish())
					return;

				Status.Close();

				this.TryFinish();

				if (base.TryFinish())
					return;

				if (fileName != string.Empty)
					documentWriter.Start();

				if (show && (! AppSettings2.Instance.SilenceMode))
					documentWriter.Stop();
				else
					documentWriter.Clear();
			}
			catch
			{
				documentWriter.Clear();
				throw;}
		}

		protected new void TryFinish()
		{
			foreach (IHierarchyNode node in Target.GetChildren())
			{
				this.BuildFullName(node, string.Empty);

				if (Status.Validate())
					return;
			}
		}

		protected new void BuildFullName(IHierarchyNode node, string prefix)
		{
			if (Status.Validate())
				return;

			string name = base.BuildFullName(node, prefix);
			documentWriter.SetItemDescription(name.ToUpper(), node.GetTitle().ToString());

			foreach (IRecordAccessor field in node.GetChildren())
			{
				string key = name + StringTable.BJ() + field.GetKey();
				documentWriter.SetItemDescription(key.ToUpper(), field.GetData().ToString());
			}

			// The step is counted after the node's values are set, whereas ExcelReportWriter
			// counts it before.
			Status.Close();

			if (node.HasErrors())
			{
				// Nested nodes extend the progress total, because Attach reserved steps only for
				// the direct children.
				Status.ScrollTo(node.GetErrors().Count);

				foreach (ContainerElement child in node.GetErrors())
				{
					if (Status.Validate())
						return;

					this.BuildFullName(child, this.StripPrefix(node, name));
				}
			}
		}
	}
}
