using System;
using System.Linq;
using GARTARO.ReportPreviewPersonal.Controllers;
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Report.Models.Settings;
using Xunit;

namespace GARTARO.ReportPreviewPersonal.Tests
{
    public class ReportValidationTests
    {
        // The check the background AU report job runs before it saves a report: the gaps of the
        // collected report are listed for the window; the marriage date is asked for only when the
        // RI settings show the debtor's marital status.
        [Fact]
        public void ReportGapsAreListedAndMarriageDateFollowsTheSettings()
        {
            var report = new Информация_для_отчета_АУ
            {
                Тип_процедуры = "Реализация имущества",
                Должник = new Должник
                {
                    Наименование = "Иванов Иван Иванович",
                    СНИЛС = "112-233-445 95",
                    Дата_рождения = "01.01.1980",
                    Место_рождения = "г. Тверь",
                    Супруги = new[]
                    {
                        new Супруг
                        {
                            Фамилия = "Иванова", Имя = "Мария", ФИО_творительный_падеж = "Ивановой Марией",
                            Брачный_договор_формулировка = "брачный договор заключен"
                        }
                    }
                }
            };
            var settings = new ManagerReportSettings { OtherDataSettings = new OtherDataRI { ShowMaritalStatusDebtor = true } };

            var model = ValidationReportController.GetValidationReportModel(report, settings);
            var texts = model.UnverifiedData.Select(x => x.DisplayText).ToList();

            Assert.Equal("РИ", model.ProcedureShortName);
            Assert.Equal("Иванов Иван Иванович", model.DebtorName);
            Assert.Contains("не указан ИНН должника", texts);
            Assert.DoesNotContain("не указан СНИЛС должника", texts);
            Assert.Contains("отсутствует информация о дате брачного договора, заключенного с Ивановой Марией", texts);
            Assert.Contains("отсутствует информация о дате заключения брака с Ивановой Марией", texts);

            settings.OtherDataSettings = new OtherDataRI { ShowMaritalStatusDebtor = false };
            texts = ValidationReportController.GetValidationReportModel(report, settings).UnverifiedData.Select(x => x.DisplayText).ToList();
            Assert.DoesNotContain(texts, t => t.StartsWith("отсутствует информация о дате заключения брака", StringComparison.Ordinal));
        }
    }
}
