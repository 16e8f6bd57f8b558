using System;
using System.Threading;
using System.Windows.Forms;
using GARTARO.Data.CS.Mail;
using OBVEVO.Domain.Mail.RPSS;
using Xunit;

/// <summary>
/// The postal API tab's status update: the tracking the program gives back lands in the model, a
/// failed one marks it as a sending error, and the page gets the model back under the request's id.
/// </summary>
public class ApiTabTests
{
    class Program : IApiTabBridge, IApiTabView
    {
        public LetterTracking Answer;
        public string CallbackId, CallbackJson;
        public readonly ManualResetEventSlim Called = new ManualResetEventSlim();
        public LetterTracking GetTrackingInfo(string barcode) => Answer;
        public IWin32Window Owner => null;
        public object Invoke(Delegate method) => null;
        public void InvokeScript(string scriptName, params object[] scriptArgs)
        {
            CallbackId = (string)scriptArgs[0];
            CallbackJson = (string)scriptArgs[1];
            Called.Set();
        }
    }

    static ApiTabExternal Update(Program program, out string id)
    {
        var tab = new ApiTabExternal(program, program);
        id = tab.StartUpdate("rpss-1");
        Assert.True(program.Called.Wait(TimeSpan.FromSeconds(10)));
        return tab;
    }

    [Fact]
    public void Tracking_lands_in_the_model_and_a_failure_marks_a_sending_error()
    {
        var ok = new Program { Answer = new LetterTracking { IsOK = true, TrackNumber = "RA1", DeliveryStatus = LetterTracking.Status.Accepted } };
        var tab = Update(ok, out var id);
        Assert.Equal(LetterTracking.Status.Accepted, tab.Model.Status);
        Assert.Equal(id, ok.CallbackId);
        Assert.Contains("\"RA1\"", ok.CallbackJson);

        var failed = new Program();
        tab = Update(failed, out id);
        Assert.Equal(LetterTracking.Status.SendError, tab.Model.Status);
        Assert.Equal(id, failed.CallbackId);
    }
}
