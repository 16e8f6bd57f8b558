using System;
using System.Collections.Generic;
using GARTARO.Data.CS;
using GARTARO.Data.CS.Managers.RPAuthData;
using GARTARO.Data.CS.ProcedureContinueReason;
using GARTARO.Data.CS.RPSS;
using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using Xunit;

/// <summary>
/// The petition wording for extending a procedure, and sending letters through the postal API:
/// the dispatcher hands every letter to the send function with the manager's decrypted token and
/// marks the letters that went out.
/// </summary>
public class ContinueReasonAndRpssTests
{
    [Fact]
    public void ReceivershipReasonsAreJoinedWithTheLastOneApart()
    {
        var text = ProcedureContinueReasonHelper.GetTextByContinueReason(Common.ManagerProcedureType.Keyed,
            ContinueReasonKP.CheckLocationProblem | ContinueReasonKP.NeedAuction | ContinueReasonKP.NotPayCreditors);

        Assert.StartsWith("До настоящего времени не все мероприятия конкурсного производства", text);
        Assert.EndsWith("в связи с возникновением трудностей по установлению местонахождения имущества должника и принадлежащих ему материальных ценностей, "
            + "необходимостью организации и проведения торгов по продаже имущества должника, "
            + "а также в связи с необходимостью завершения расчетов с кредиторами.", text);
    }

    [Fact]
    public void CustomReasonWithoutTextAndUnsupportedProcedures()
    {
        var text = ProcedureContinueReasonHelper.GetTextByContinueReason(Common.ManagerProcedureType.Recorded, ContinueReasonRI.Custom, " ");
        Assert.EndsWith("а именно: ____________________________________.", text);
        Assert.Contains("реализации имущества гражданина", text);

        Assert.Throws<Exception>(() => ProcedureContinueReasonHelper.GetTextByContinueReason(Common.ManagerProcedureType.Plain, ContinueReasonKP.Custom));
    }

    [Fact]
    public void DispatcherSendsEveryLetterAndMarksTheSentOnes()
    {
        var log = new List<string>();
        var sent = new List<SendLetterRequest>();
        ApiAuthData usedAuth = null;
        SendLetterResponse Send(SendLetterRequest request, ApiAuthData auth)
        {
            lock (sent)
            {
                sent.Add(request);
                usedAuth = auth;
            }
            return request.Data.Requisites.RegNumber == "7"
                ? new SendLetterResponse { IsOK = true, LetterId = 42 }
                : new SendLetterResponse { IsOK = false, Message = "отказ" };
        }

        var manager = new ManagerInfo { RpssApiId = "id", RpssApiToken = RPAuthDataController.Encrypt("token"), INN = "770000000000" };
        manager.FullNames.Nominative = "Иванов Иван Иванович";
        var debtorLetter = new MailOutInfo { MailNumber = "7", RequestType = RequestTypeEnum.Debtor, RecipientName = "Петров  Пётр Петрович", SendDate = new DateTime(2024, 3, 1) };
        var bankLetter = new MailOutInfo { MailNumber = "8", RequestType = RequestTypeEnum.BankRequest, RecipientName = "АО Банк" };

        var dispatcher = new AsyncSendingDispatcher(log.Add, Send);
        dispatcher.AppendSendingTask(debtorLetter, manager);
        dispatcher.AppendSendingTask(bankLetter, manager);
        dispatcher.StartSending();

        Assert.Equal(2, sent.Count);
        Assert.Equal("token", usedAuth.Token);
        Assert.Equal("42", debtorLetter.RpssId);
        Assert.Equal(RpssMailStatus.WaitSendingApi, debtorLetter.RpssStatus);
        Assert.Null(bankLetter.RpssId);
        Assert.Contains(log, line => line.Contains("ИТОГ: отправлено 1 письмо, не отправлено 1 письмо"));

        var toDebtor = sent.Find(r => r.Data.Requisites.RegNumber == "7").Data;
        Assert.True(toDebtor.To.IsPerson);
        Assert.Equal("Пётр", toDebtor.To.FirstName);
        Assert.Equal("01.03.2024", toDebtor.Requisites.SendDate);
        var toBank = sent.Find(r => r.Data.Requisites.RegNumber == "8").Data;
        Assert.False(toBank.To.IsPerson);
        Assert.Equal("АО Банк", toBank.To.FullName);
    }
}
