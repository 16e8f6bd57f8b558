using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using App.Storage;
using OBVEVO.Domain.Efrsb;
using Xunit;

/// <summary>The dialog where the manager picks which contacts the EFRSB messages show.</summary>
public class EfrsbMessageSettingsDialogTests
{
    [Fact]
    public void TheBoxCaptionedFaxShowsTheFaxFlag()
    {
        using (var dialog = new EfrsbMessageSettingsDialog(new EfrsbMessageSettingsInfo { ShowFaxAU = true }))
        {
            dialog.Show();
            var boxes = CheckBoxes(dialog).ToList();

            Assert.True(boxes.Single(b => b.Text == "Факс").Checked);
            Assert.False(boxes.Single(b => b.Text == "Мобил. телефон").Checked);
            Assert.False(boxes.Single(b => b.Text == "E-mail").Checked);
        }
    }

    private static IEnumerable<CheckBox> CheckBoxes(Control parent)
    {
        foreach (Control control in parent.Controls)
        {
            if (control is CheckBox box)
                yield return box;
            foreach (CheckBox inner in CheckBoxes(control))
                yield return inner;
        }
    }
}
