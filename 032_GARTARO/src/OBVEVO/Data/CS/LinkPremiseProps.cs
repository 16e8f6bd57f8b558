/*
 * A LinkLabel whose text describes a premise; clicking it opens a modal FormPremiseProps on that
 * data, and on OK stores the edited result, refreshes the text and raises OnChange.
 */
using System;
using GARTARO.Data.CS.BuildingDeveloper.Premise;
using System.Windows.Forms;
using PremiseFormInfo = OBVEVO.Data.CS.BuildingDeveloper.Premise.PremiseFormInfo;

namespace OBVEVO.Data.CS
{
	public class LinkPremiseProps : LinkLabel
	{
		private const string NotSpecified = "Указать...";

		private PremiseFormInfo premiseFormInfo;

		public LinkPremiseProps()
		{
			
		}
		public PremiseFormInfo PremiseFormInfo
		{
			get
			{
				// The value is created on first read, so the click handler always passes the form
				// a non-null object.
				return premiseFormInfo ??= new PremiseFormInfo();
			}
			set
			{
				premiseFormInfo = value;
				string premiseState = premiseFormInfo.ToString();
				// Null or empty ToString output shows the placeholder instead of a blank link.
				if(string.IsNullOrEmpty(premiseState))
                {
					Text = NotSpecified;
					return;
                }
				Text = premiseState;
			}
		}

		public event Action OnChange;

		protected override void OnClick(EventArgs e)
		{
			using (var form = new FormPremiseProps(PremiseFormInfo))
			{
				if ((form as Form).ShowDialog(this) == DialogResult.OK)
				{
					// Assigning through the property rather than the field also refreshes the link
					// text.
					PremiseFormInfo = form.PremiseFormInfo;
					OnChange?.Invoke();
				}
			}
		}
	}
}
