using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.FA.Controllers;
using GARTARO.Data.CS.FA.Controls;
using GARTARO.Data.CS.FA.Forms;
using OBVEVO.Domain.FA;
using Xunit;

/// <summary>
/// The conclusions of the financial analysis: the dialog gives back what it was loaded with, the
/// petition to move to another procedure included (its entries differ by procedure only), and the
/// control on the analysis form writes them out, with the other source's own text.
/// </summary>
public class FinancialAnalysisResultsTests
{
    [Fact]
    public void The_dialog_keeps_the_conclusions_and_the_control_writes_them_out()
    {
        var results = new Результаты
        {
            средств = Средств.Недостаточно,
            восстановить = Восстановить.Невозможно,
            ходатайствовать = Ходатайствовать.О_переходе_к_процедуре,
            перейти_к = Тип_процедуры.РИ,
            источник = Источник.Не_средства_должника,
            другой_источник = "средства кредитора"
        };

        var saved = new Результаты();
        using (var form = new FormResultsOfFA(Тип_процедуры.РД, "Иванов"))
        {
            form.LoadFrom(results);
            form.SaveTo(saved);
        }
        Assert.Equal(results.ToJSON(), saved.ToJSON());

        using (var control = new UCResultsOfFA())
        {
            control.LoadFrom(saved);
            var text = control.Controls.OfType<LinkLabel>().Single().Text;
            Assert.Contains("НЕДОСТАТОЧНО", text);
            Assert.Contains("О ПРИЗНАНИИ ГРАЖДАНИНА БАНКРОТОМ И ПЕРЕХОДЕ К ПРОЦЕДУРЕ РЕАЛИЗАЦИИ ИМУЩЕСТВА", text);
            Assert.Contains("СРЕДСТВА КРЕДИТОРА", text);
        }
    }

    /// <summary>The texts the report's editor writes for the conclusions it is handed (indexed by their values).</summary>
    [Fact]
    public void The_default_texts_say_the_conclusions()
    {
        Assert.EndsWith("должника невозможно", InfoAboutFADebtorPhysicalController.GetDefaultTypeTextForInfoAboutRestoringDebtor()[(int)Восстановить.Невозможно]);
        Assert.EndsWith("должника возможно", InfoAboutFADebtorPhysicalController.GetDefaultTypeTextForInfoAboutRestoringDebtor()[(int)Восстановить.Возможно]);
        Assert.EndsWith("управляющему достаточно", InfoAboutFADebtorPhysicalController.GetDefaultTypeTextForInfoSufficiencyCoverPayingRemunerationAU()[(int)Средств.Достаточно]);
    }
}
