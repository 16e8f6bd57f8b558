/*
 * Init attaches the label panel's inner TextBoxPanel and the field panel view's FieldPanel to the
 * inherited Binder, and it must run before Bind. Routing then shows the field panel view for a
 * FieldDescriptor and the label panel for a DetailDescriptor.
 */
using App.Lists;

namespace App.Controls
{
	/// <summary>
	/// Shows either the labelled field panel or the label panel.
	/// </summary>
	public class ViewSwitcher : App.Lists.Binder
	{
		LabeledFieldPanel fieldPanelView;
		LabelPanel labelPanel;
		public void Init(LabeledFieldPanel fieldPanelView, LabelPanel labelPanel)
		{
			this.Attach(labelPanel.fieldPanel, (IFormCommands)fieldPanelView.FieldPanel);
            this.fieldPanelView = fieldPanelView;
			this.labelPanel = labelPanel;
		}

		public override void GetExposureRecipients()
		{
			labelPanel.Visible = false;
            fieldPanelView.Visible = true;
		}
		public override void ReadLastSequence()
		{
			labelPanel.Visible = true;
            fieldPanelView.Visible = false;
		}

	}
}
