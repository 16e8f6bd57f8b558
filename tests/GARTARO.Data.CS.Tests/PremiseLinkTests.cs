using System;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.BuildingDeveloper.Premise;
using OBVEVO.Data.CS;
using Xunit;

/// <summary>
/// The claim form's premise link opens the premise dialog and tells its listeners when the premise data was confirmed.
/// </summary>
public class PremiseLinkTests
{
    class Link : LinkPremiseProps { public void Press() => OnClick(EventArgs.Empty); }

    [Fact]
    public void The_change_event_sees_the_premise_data_just_confirmed()
    {
        var link = new Link();
        string seen = null;
        link.OnChange += () => seen = link.PremiseFormInfo.Formulation;
        using (var timer = new Timer { Interval = 100 })
        {
            timer.Tick += (s, e) =>
            {
                var dialog = Application.OpenForms.OfType<FormPremiseProps>().FirstOrDefault();
                if (dialog != null && dialog.Visible)
                {
                    timer.Stop();
                    dialog.Save("{\"formulation\":\"Квартира 5\"}");
                }
            };
            timer.Start();
            link.Press();
        }
        Assert.Equal("Квартира 5", seen);
    }
}
