/*
 * Supplies the subject-specific pieces of the row parsing step: a fixed panel selector, a
 * PreviewRow for each source row, and FixParsers. Before parsing, FixParsers offers to reuse an
 * already assigned column for the organisation name fields.
 */
using System;
using System.Linq;
using System.Windows.Forms;

using Xceed.Grid;
using GALRIRIX.Economic.Subjects.UI;
using GALRIRIX.Economic.Import;



namespace GALRIRIX.Economic.Subjects.Import
{
	public class Step_ParseRows : GALRIRIX.Economic.Import.Step_ParseRowsBase
	{
		private ISelectPanelItem select_panel_item;

		protected override ISelectPanelItem DefaultSelectPanelItem
		{
			get
			{
				if (select_panel_item == null)
					select_panel_item = new SelectPanelItem();

				return select_panel_item;
			}
		}

		/// <summary>
		/// allGroups is not passed on.
		/// </summary>
		protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
		{
			return new PreviewRow(settings, orow, cvmap, itypecolumn, note);
		}

		protected override void FixParsers()
		{
			ColumnFormatBase cf;

			// If no column holds the full name but one holds the short name, the user may assign
			// that column to both.
			if (m_Settings.FindColumnForParser(NameFormat.Instance) == null)
				if ((cf = m_Settings.FindColumnForParser(ShortNameFormat.Instance)) != null)
				{
					if (MessageBox.Show("Назначить для распознавания поля \"Наименование\" тот же столбец,\r\nчто и для \"Сокр. наименование\"?",
						    "Внимание",
						    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
						cf.Parsers.Add(NameFormat.Instance);
				}

			ColumnFormat cfLast = (ColumnFormat)m_Settings.FindColumnForParser(LastFirstMiddleNameParser.Instance);
			ColumnFormat cfFirst = (ColumnFormat)m_Settings.FindColumnForParser(FirstNameFormat.Instance);

			// Runs only for legal persons, per the flag set in Step_FormatForColumns.DataSave. It
			// offers the full-name column, or else the first-name column, for the short name, and
			// also adds the full name if that is still unassigned.
			if (ParsersForColumnForm.IsNaturalPerson == false)
			{
				if (m_Settings.FindColumnForParser(ShortNameFormat.Instance) == null && (cfLast != null || cfFirst != null))
				{
					string mess = "Назначить для распознавания поля \"Сокр. наименование:\" тот же столбец,\r\nчто и для";
					mess += (cfLast != null) ? " \"Распознать: ФИО\"?" : " \"Имя\"?";
					if (MessageBox.Show(mess,
						    "Внимание",
						    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						cf = (cfLast != null) ? cfLast : cfFirst;
						cf.Parsers.Add(ShortNameFormat.Instance);
						if (m_Settings.FindColumnForParser(NameFormat.Instance) == null)
							cf.Parsers.Add(NameFormat.Instance);
					}
				}

			}
		}

	}

	public class SelectPanelItem : ISelectPanelItem
	{
		PanelItem[] panels;

		public PanelItem[] Panels
		{
			get
			{
				if (panels == null)
					panels = new PanelItem[] { new Minimum2() };
				return panels;
			}
		}

		/// <summary>
		/// Ignores type and always returns the single Minimum2 panel.
		/// </summary>
		public PanelItem SelectPanel(System.Type type)
		{
			return Enumerable.First(Panels);
		}
	}
}
