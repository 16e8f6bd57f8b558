using System;
using System.IO;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Factory;
using Xunit;

/// <summary>
/// The bank request letter of a packet request, assembled from the program's HTML templates
/// (html/…/packetRequest): header, styles and the body chosen by person and procedure.
/// </summary>
public class BankTemplateTests
{
    [Fact]
    public void Bank_request_for_the_debtors_spouse_in_RI_is_framed_from_the_spouse_RI_body_and_missing_bodies_are_unavailable()
    {
        var root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaroa_templates_" + Guid.NewGuid().ToString("N"))).FullName;
        var packet = Path.Combine(root, "packetRequest");
        Directory.CreateDirectory(Path.Combine(packet, "bank", "spouses", "RI"));
        File.WriteAllText(Path.Combine(packet, "headerForWord.html"), "<html><head>");
        File.WriteAllText(Path.Combine(packet, "styles.html"), "<style>p{}</style>");
        File.WriteAllText(Path.Combine(packet, "bank", "spouses", "RI", "unknownAccounts_RI_s.html"), "<p>Запрос о счетах супруга</p>");

        var provider = new BankTemplateProviderCreator().CreateTemplateProvider(root);
        var spouseInRI = new BankCondition { PersonTypeFolder = PersonTypeFolder.Spouse, ProcedureTypeFolder = ProcedureTypeFolder.RI, BankRequestType = BankRequestType.UnknownAccounts };

        Assert.True(provider.IsAvailable(spouseInRI));
        Assert.Equal("<html><head><style>p{}</style></head><body><p>Запрос о счетах супруга</p></body></html>", provider.GetTemplate(spouseInRI));

        var debtorInRD = new BankCondition { PersonTypeFolder = PersonTypeFolder.Debtor, ProcedureTypeFolder = ProcedureTypeFolder.RD, BankRequestType = BankRequestType.UnknownAccounts };
        Assert.False(provider.IsAvailable(debtorInRD));
        Assert.Null(provider.GetBody(debtorInRD));
    }
}
