using System.IO;
using System.Xml.Linq;
using GARTARO.ReportPreviewPersonal.Report;
using OBVEVO.DataExchange.Report.Xml;
using Xunit;

/// <summary>
/// The personal variant of the administrator's report, written as XML the way the desktop program
/// does it (MainController.BuildReportXml): 117's report data serialized by 026's builder.
/// </summary>
public class PersonalReportXmlTests
{
    [Fact]
    public void ReportDataIsWrittenUnderTheSchemeRootAndNamespace()
    {
        var info = new Информация_для_отчета_АУ { Дата_отчета = "01.10.2024", Тип_процедуры = "РИ", Расширенная_форма = true };

        byte[] xml = PhysicalReportInfoXmlBuilder.CreateActualXmlForReport(info);

        XNamespace ns = "http://tempuri.org/report-scheme.xsd";
        XElement root = XDocument.Load(new MemoryStream(xml)).Root;
        Assert.Equal(ns + "Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре", root.Name);
        Assert.Equal("01.10.2024", (string)root.Element(ns + "Дата_отчета"));
        Assert.Equal("true", (string)root.Element(ns + "Расширенная_форма"));
    }
}
