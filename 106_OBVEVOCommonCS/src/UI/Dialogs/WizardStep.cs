/*
 * Plain holder for one wizard page: its panel, header title and subtitle, whether going back is
 * allowed, the Next button caption and an optional control to focus. Every overload chains to the
 * six-argument constructor, defaulting canGoBack to true, the caption to the standard Next text
 * and the start control to null.
 */
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Dialogs
{
	public class WizardStep
	{
		public string Title;
		public string SubTitle;
		public bool CanGoBack;
		public string NextCommand;
		public Control StartControl;
		public Panel Panel;

		/// <summary>
		/// Leaves every field null or false; the caller must fill in Panel before use.
		/// </summary>
		public WizardStep()
		{
		}

		public WizardStep(Panel panel)
			: this(panel, "", "", true)
		{
		}

		public WizardStep(Panel panel, string title, string subTitle)
			: this(panel, title, subTitle, true)
		{
		}

		public WizardStep(Panel panel, string title, string subTitle, bool canGoBack)
			: this(panel, title, subTitle, canGoBack, "&Далее >", null)
		{
		}

		public WizardStep(Panel panel, string title, string subTitle, bool canGoBack, string nextCommand)
			: this(panel, title, subTitle, canGoBack, nextCommand, null)
		{
		}

		public WizardStep(Panel panel, string title, string subTitle, Control startFocusCtrl)
			: this(panel, title, subTitle, true, "&Далее >", startFocusCtrl)
		{
		}

		public WizardStep(Panel panel, string title, string subTitle, bool canGoBack, string nextCommand, Control startControl)
		{
			this.Panel = panel;
			this.Title = title;
			this.SubTitle = subTitle;
			this.CanGoBack = canGoBack;
			this.NextCommand = nextCommand;
			this.StartControl = startControl;
		}

		/// <summary>
		/// Focus goes to StartControl when one was given, otherwise to the panel.
		/// </summary>
		public void Focus()
		{
			if(StartControl!=null)
				StartControl.Focus();
			else
				Panel.Focus();		
		}
	}
}
