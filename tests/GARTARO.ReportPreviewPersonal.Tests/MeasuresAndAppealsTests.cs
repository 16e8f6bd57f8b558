using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using GARTARO.ReportPreviewPersonal.Controllers;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Domain.Procedures;
using Xunit;

/// <summary>
/// The measures and complaints the procedure card keeps as JSON in ManagerProcedure.measure and
/// .appeals reach the personal manager's report: the preview's sections and the report's own collection.
/// </summary>
public class MeasuresAndAppealsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc;

    public MeasuresAndAppealsTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
        _manproc = _db.Procedure(Guid.NewGuid(), "Иванов Иван Иванович", 10, start: new DateTime(2024, 1, 10));
        // Written as the card writes them: its measures through DataMeasureInfo, both lists by JavaScriptSerializer.
        var measure = new DataMeasureInfo();
        measure.FillData(new MeasureInfo { Номер = 1, ВидМеры = "Меры по поиску имущества", ПринятаяМера = "Запрос в Росреестр", ДатаПринятойМеры = new DateTime(2024, 2, 5, 10, 30, 0), Результат = "Получен ответ" });
        var appeal = new AppealItem { СведенияОЗаявителе = "ООО Кредитор", СодержаниеЖалобы = "Не проведено собрание", Статья = "ст. 60", СведенияОРассмотрении = "Арбитражный суд", ДатаРассмотрения = "05.03.2024", ПриятоеРешение = "Отказано", ДатаПоступленияЖалобы = "01.03.2024" };
        var js = new JavaScriptSerializer();
        _db.Execute("UPDATE ManagerProcedure SET measure = @p0, appeals = @p1 WHERE manproc_id = @p2",
            js.Serialize(new List<DataMeasureInfo> { measure }), js.Serialize(new List<AppealItem> { appeal }), _manproc);
    }

    [Fact]
    public void The_cards_measures_and_complaints_are_in_the_report()
    {
        var reportDate = new DateTime(2024, 12, 31);
        var buffer = new ManagerReportPreviewDataBuffer(_manproc);

        var measure = JObject.FromObject(DataReportRenderController.Информация_о_мерах(buffer, reportDate))["Информация_о_мерах"].Single();
        Assert.Equal("Меры по поиску имущества", (string)measure["Вид_меры"]);
        Assert.Equal("Запрос в Росреестр", (string)measure["Принятая_мера"]);
        Assert.Equal(new DateTime(2024, 2, 5, 10, 30, 0), (DateTime)measure["Дата_принятой_меры"]);
        Assert.Equal("Получен ответ", (string)measure["Результат"]);
        // The report itself (PreparePersonal) collects them from the row on the program's connection.
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try { Assert.Equal("Запрос в Росреестр", Assert.Single(ManagerReportData.MeasureDataCollect(buffer.ManagerProcedureRow, reportDate)).Принятая_мера); }
            finally { DB.g_Connection = null; }
        }

        var appeal = JObject.FromObject(DataReportRenderController.Жалобы_На_Действия_АУ(buffer, reportDate))["Жалоба"].Single();
        Assert.Equal("ООО Кредитор", (string)appeal["Заявитель"]);
        Assert.Equal("ст. 60", (string)appeal["Квалификация"]);
        Assert.Equal("05.03.2024", (string)appeal["Рассмотрение"]["Дата"]);
        Assert.Equal("Отказано", (string)appeal["Рассмотрение"]["Решение"]);
        Assert.Equal("01.03.2024", (string)appeal["Дата_поступления_жалобы"]);
    }
}
