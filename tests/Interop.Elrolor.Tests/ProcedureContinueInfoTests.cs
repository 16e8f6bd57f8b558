using System;
using Interop.Elrolor.Controller;
using Xunit;

/// <summary>
/// The EFRSB message names the court ruling of the latest extension of the procedure's term; an
/// extension stored without an end date still counts.
/// </summary>
public class ProcedureContinueInfoTests
{
    [Fact]
    public void The_court_date_of_an_extension_stored_without_an_end_date_is_found()
    {
        var history = "[{\"CourtDocDate\":\"05.03.2024\",\"ProcedureContinueDate\":\"\"}]";

        Assert.Equal(new DateTime(2024, 3, 5).ToShortDateString(), MessageTextGenerationController.GetActualCourtDocDateString(history));
    }
}
