using System;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using Xunit;

/// <summary>
/// The transfer window opened while the program's automatic exchange already runs (026 DataTransferForm over
/// BackgroundDataExchange): the window takes the running operation from the next header the exchange reports.
/// </summary>
public class TransferWindowTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();

    class RunningExchange : IAutoDataTransfer
    {
        public DataTransferSettings CurrentSettings { get; } = new DataTransferSettings
        {
            UserId = Guid.NewGuid(),
            Procedures = new[] { new DataTransferProcedureInfoShort { AllowSendKmToDatamart = true } }
        };
        public event Action<string> MessageSent;
        public event Action<string> ErrorSent { add { } remove { } }
        public event Action DataExchangeFinished { add { } remove { } }
        public void Report(string message) => MessageSent(message);
        public void StartDataTransfer(DataTransferSettings settings) { }
        public void CancelDataTransfer() { }
    }

    [Fact]
    public void WindowOpenedDuringTheFirstOperationFollowsIt()
    {
        DB.g_Connection = _db.Open();
        var exchange = new RunningExchange();
        using (var form = new OBVEVO.DataExchange.DataTransferForm.DataTransferForm(exchange, exchange.CurrentSettings))
        {
            form.Show();
            exchange.Report("01.06.2024 10:00:00\tПередаём данные на Витрину:");
            exchange.Report("01.06.2024 10:00:01\t1) Готовим данные КП \"Должник\"..");
        }
    }

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
