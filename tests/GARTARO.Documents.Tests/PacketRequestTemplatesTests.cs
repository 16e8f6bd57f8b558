using System;
using System.IO;
using System.Linq;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Factory;
using Xunit;

/// <summary>
/// The packet request templates ship in the build output under the root the program's bridge hands the providers
/// (GetHtmlTemplatesDefaultPath: PathHelper.GetPath("Documents\Templates")): the shared header and styles and a body for
/// every request type, person and procedure.
/// </summary>
public class PacketRequestTemplatesTests
{
    [Fact]
    public void Every_request_type_has_its_body_for_each_person_and_procedure_in_the_build_output()
    {
        var root = OBVEVO.Domain.Web.PathHelper.GetPath(@"Documents\Templates").Replace('\\', Path.DirectorySeparatorChar);
        var orgs = new RegulationOrgTemplateProviderCreator().CreateTemplateProvider(root);
        var banks = new BankTemplateProviderCreator().CreateTemplateProvider(root);
        Assert.NotEmpty(orgs.Header);
        Assert.NotEmpty(orgs.Style);
        Assert.NotEmpty(orgs.TemplateFunctions);
        foreach (var person in new[] { PersonTypeFolder.Debtor, PersonTypeFolder.Spouse, PersonTypeFolder.Child, PersonTypeFolder.DebtorSpouseChild })
        foreach (var procedure in new[] { ProcedureTypeFolder.RD, ProcedureTypeFolder.RI, ProcedureTypeFolder.UD })
        {
            foreach (var org in Enum.GetValues(typeof(RegulationOrgType)).Cast<RegulationOrgType>().Where(t => t != RegulationOrgType.None))
            {
                Assert.True(orgs.IsAvailable(new RegulationOrgCondition { PersonTypeFolder = person, ProcedureTypeFolder = procedure, RegulationOrgType = org }), $"{org} {person} {procedure}");
            }
            Assert.True(banks.IsAvailable(new BankCondition { PersonTypeFolder = person, ProcedureTypeFolder = procedure, BankRequestType = BankRequestType.UnknownAccounts }));
        }
    }
}
