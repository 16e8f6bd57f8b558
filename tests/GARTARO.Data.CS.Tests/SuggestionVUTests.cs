using System;
using GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Forms;
using GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Model;
using Newtonsoft.Json;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The temporary manager's proposal dialog gives its page the procedure's stored proposal, found in the directory by its text.
/// </summary>
public class SuggestionVUTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public SuggestionVUTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void The_page_gets_the_stored_proposal_as_an_object()
    {
        Guid manproc = Guid.NewGuid(), suggestion = Guid.NewGuid();
        _db.Insert("Suggestion", ("id_suggestion", suggestion), ("suggestion_text", "Ввести наблюдение"), ("custom", false));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("suggestion_report", "Ввести наблюдение"));
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                using (var form = new FormSuggestionVU(manproc, new SuggestionDS()))
                {
                    Assert.Equal(suggestion, JsonConvert.DeserializeObject<SuggestionVUModel>(form.GetSelectedItem()).SuggestionId);
                }
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
