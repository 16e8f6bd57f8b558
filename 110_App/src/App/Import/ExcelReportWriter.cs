/*
 * Fills a copied template through a WordSession. Open sets a temporary path, copies and opens the
 * template, groups items and merges the target's XML. It then walks the target's child nodes,
 * writing each node's title and fields into uppercase placeholders and recursing into the nodes
 * from GetErrors. The inherited bool TryFinish is checked between stages, while the hiding
 * TryFinish and BuildFullName stop once Status.Validate() reports true.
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

	public class ExcelReportWriter:ReportBase, IDocumentLoader
	{
		protected WordSession excelWriter;

		public ExcelReportWriter()
		{
			excelWriter = new WordSession();
			Output = excelWriter;
		}

		public void Attach(IComNode target, IEventSource status)
		{
			this.Target = target;
			this.Status = status;
			// Reserves one step per child plus one for the Close in Open; three children give four
			// steps, and each child's BuildFullName uses one of them.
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

				Target.A(XmlReport.CreateTempPath(StringTable.bki(), StringTable.bki()));
				excelWriter.CopyTemplateAndOpen(Target.b(), Target.C(), Target.a(), fileName);

				if (base.TryFinish())
					return;

				excelWriter.GroupItems();

				if (base.TryFinish())
					return;

				Status.Close();
				excelWriter.MergeXmlItems(Target.ToXml());

				// Calls the hiding void version that fills placeholders; the base.TryFinish calls
				// around it are the bool check.
				this.TryFinish();

				if (base.TryFinish())
					return;

				excelWriter.DoNothing();

				if (fileName != string.Empty)
					excelWriter.Start();

				if (show && (! AppSettings2.Instance.SilenceMode))
					excelWriter.Stop();
				else
					excelWriter.Clear();
			}
			catch
			{
				excelWriter.Clear();
				throw;}
		}

		protected new void TryFinish()
		{
			foreach (IHierarchyNode node in Target.GetChildren())
			{
				if (node.HasErrors())
				{
					if (Status.Validate())
						return;

					string rowsName = StringTable.dhs() + node.GetName().ToUpper();
					excelWriter.FillRepeatingRows(Status, rowsName, node);
				}

				this.BuildFullName(node, string.Empty);

				if (Status.Validate())
					return;
			}
		}

		protected new void BuildFullName(IHierarchyNode node, string prefix)
		{
			if (Status.Validate())
				return;

			Status.Close();
			string name = base.BuildFullName(node, prefix);
			excelWriter.FillPlaceholder(name.ToUpper(), node.GetTitle().ToString());

			foreach (IRecordAccessor field in node.GetChildren())
			{
				string key = name + StringTable.BJ() + field.GetKey();
				excelWriter.FillPlaceholder(key.ToUpper(), field.GetData());
			}

			if (node.HasErrors())
			{
				// Nested nodes add their count to the progress total, because Attach reserved
				// steps only for the target's direct children.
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
