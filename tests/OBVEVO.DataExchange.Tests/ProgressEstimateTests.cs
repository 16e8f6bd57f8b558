using System;
using Xunit;

/// <summary>
/// The transfer window's progress of a one-stage check (085 RequirementsAcceptProgressEstimator): the stage's
/// "N) ..." messages give the share of procedures done and the time left; its closing message ends it.
/// The announcements download (026 AnnouncementsEstimate) counts each sub-stage when its end message comes.
/// </summary>
public class ProgressEstimateTests
{
    [Fact]
    public void StageMessagesGiveTheShareDoneAndItsEndGivesAll()
    {
        var type = typeof(OBVEVO.CaseBook.CaseBookInfo).Assembly.GetType("OBVEVO.CaseBook.DataTransferForm.RequirementsAcceptProgressEstimator");
        var estimator = Activator.CreateInstance(type, 4);
        Func<string, object> read = name => type.GetProperty(name).GetValue(estimator);
        Action<string> estimate = message => type.GetMethod("EstimateProgress").Invoke(estimator, new object[] { message });

        estimate("3) Добавляем параметры опубликованного сообщения о включении заявленных требований кредитора");
        Assert.Equal(50, read("Progress"));
        // Two procedures are left at the stage's default time each.
        Assert.Equal(240000L, read("RemainTime"));

        estimate("Завершили добавление параметров опубликованного сообщения о включении заявленных требований кредитора");
        Assert.Equal(100, read("Progress"));
        Assert.Equal(0L, read("RemainTime"));
    }

    [Fact]
    public void EachEndOfAnnouncementLoadingCountsItsOwnSubStage()
    {
        var type = typeof(OBVEVO.DataExchange.DataTransferForm.DataTransferStageTimer).Assembly.GetType("ProgressReporting.AnnouncementsEstimate");
        var estimator = Activator.CreateInstance(type, 2);
        Action<string> estimate = message => type.GetMethod("EstimateProgress").Invoke(estimator, new object[] { message });

        estimate("..Загрузка объявлений ЕФРСБ по должникам успешно завершена.");
        Assert.Equal(50, type.GetProperty("Progress").GetValue(estimator));
        estimate("..Загрузка объявлений ЕФРСБ по должникам успешно завершена.");
        Assert.Equal(100, type.GetProperty("Progress").GetValue(estimator));
    }
}
