using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.ManagerProcedure.Report;
using OBVEVO.Data;
using OBVEVO.Domain.Procedures;
using Xunit;

/// <summary>
/// The manager's report of a company's procedure (Prepare, which the main window's report export
/// calls for a procedure not of an individual) takes the measures and complaints the procedure card
/// keeps as JSON in ManagerProcedure.measure and .appeals.
/// </summary>
public class ManagerReportMeasuresAppealsTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    readonly Guid _manproc;

    public ManagerReportMeasuresAppealsTests(SchemaDatabase db)
    {
        _db = db;
        var manager = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"), ("firstname", "Пётр"), ("middlename", "Петрович"),
            ("default_post_address", 2), ("c_address", "Москва, а/я 1"));
        _manproc = _db.Procedure(manager, "ООО Должник", (int)DBCommon.ManagerProcedureType.CompetitiveProceedingsNew, start: new DateTime(2024, 1, 10));
        _db.Execute("UPDATE Deptor SET fullname = name");
        // Written as the card writes them: its measures through DataMeasureInfo, both lists by JavaScriptSerializer.
        var measure = new DataMeasureInfo();
        measure.FillData(new MeasureInfo { Номер = 1, ВидМеры = "Меры по взысканию дебиторской задолженности", ПринятаяМера = "Претензия дебитору", ДатаПринятойМеры = new DateTime(2024, 2, 5, 10, 30, 0), Результат = "Оплачено" });
        var appeal = new AppealItem { СведенияОЗаявителе = "ФНС России", СодержаниеЖалобы = "Не опубликовано сообщение", Статья = "ст. 28", СведенияОРассмотрении = "Арбитражный суд", ДатаРассмотрения = "05.03.2024", НомерДокументаПоИтогам = "А40-1/2024", ПриятоеРешение = "Отказано" };
        var js = new JavaScriptSerializer();
        _db.Execute("UPDATE ManagerProcedure SET measure = @p0, appeals = @p1, contact_id = @p2, assigned_manager_date = procedure_start, beginFoundation = 0, " +
            "registry_report_data = '{}', is_iomanager = false WHERE manproc_id = @p2",
            js.Serialize(new List<DataMeasureInfo> { measure }), js.Serialize(new List<AppealItem> { appeal }), _manproc);
    }

    [Fact]
    public void The_cards_measures_and_complaints_are_in_the_report()
    {
        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var report = ManagerReportData.Prepare(_manproc, new DateTime(2024, 12, 31));

                var measure = Assert.Single(report.Информация_о_мерах);
                Assert.Equal("Меры по взысканию дебиторской задолженности", measure.Вид_меры);
                Assert.Equal("Претензия дебитору", measure.Принятая_мера);
                Assert.Equal(new DateTime(2024, 2, 5, 10, 30, 0), measure.Дата_принятой_меры);
                Assert.Equal("Оплачено", measure.Результат);

                var appeal = Assert.Single(report.Жалобы_На_Действия_АУ);
                Assert.Equal("ФНС России", appeal.Заявитель);
                Assert.Equal("ст. 28", appeal.Квалификация);
                Assert.Equal("05.03.2024", appeal.Рассмотрение.Дата);
                Assert.Equal("Отказано", appeal.Рассмотрение.Решение);
                Assert.Equal("А40-1/2024", appeal.Документ_по_итогам);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
