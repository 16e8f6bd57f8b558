using System.IO;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using GARTARO.FnsReportPreviewPersonal;
using GARTARO.FnsReportPreviewPersonal.Report;
using Xunit;

/// <summary>
/// The FNS export of an individual's report as the desktop program runs it (MainController
/// ExportReportToXml): the report model goes through FnsReportConverter, the file is serialized and checked
/// against the FNS schema.
/// </summary>
public class FnsReportConverterTests
{
    private const string Report = @"<Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре xmlns=""http://tempuri.org/report-scheme.xsd"">
  <Дата_отчета>05.03.2024</Дата_отчета>
  <Тип_процедуры>Реализация имущества</Тип_процедуры>
  <Арбитражный_управляющий>
    <Фамилия>Петров</Фамилия><Имя>Пётр</Имя><Отчество>Петрович</Отчество><ИНН>771234567890</ИНН>
    <СРО><Наименование>СРО АУ</Наименование><ИНН>7701234567</ИНН></СРО>
    <Доп_страхование />
  </Арбитражный_управляющий>
  <Должник>
    <Наименование_без_предыдущего_ФИО>Иванов Иван Сергеевич</Наименование_без_предыдущего_ФИО>
    <ИНН>500100732259</ИНН>
    <Банковские_карты_должника /><Счета_должника />
  </Должник>
  <Судебное_дело><Даты><Введена_процедура>01.02.2024</Введена_процедура></Даты></Судебное_дело>
  <Привлеченные_специалисты><Специалисты /></Привлеченные_специалисты>
  <Жалобы_На_Действия_АУ /><Информация_о_мерах />
  <Реестродержатель />
  <Формирование_реестра><Публикация_о_введении /><Дата_закрытия_реестра>5 марта 2024 г.</Дата_закрытия_реестра></Формирование_реестра>
  <Сведения_о_требованиях_кредиторов><Список_требований_кредиторов>
    <ТребованиеКредитора><Признак_кредитора>true</Признак_кредитора><Наименование>ООО Ромашка</Наименование><ИНН_Кредитора>7701234567</ИНН_Кредитора>
      <Сумма>1000.50</Сумма><Погашено>0</Погашено><Процент_погашения>0</Процент_погашения><Дата_погашения></Дата_погашения></ТребованиеКредитора>
  </Список_требований_кредиторов></Сведения_о_требованиях_кредиторов>
  <Сведения_о_текущих_требованиях><Текущие_требования_очереди /></Сведения_о_текущих_требованиях>
  <Расходы_на_процедуру><Расходы /></Расходы_на_процедуру>
  <Сведения_о_процедуре><Процедура_РИ>
    <Имущество_Гражданина><Список_объектов>
      <Категория_объектов_ИГ><Наименование>6. Ценные бумаги и прочие финансовые инструменты всего, в том числе:</Наименование><Список_объектов>
        <Объект_ИГ><Наименование_объекта>Облигации</Наименование_объекта><Сведения_о_стоимости><Включается><Стоимость_от_АУ>100</Стоимость_от_АУ></Включается><Исключается /></Сведения_о_стоимости></Объект_ИГ>
      </Список_объектов></Категория_объектов_ИГ>
    </Список_объектов></Имущество_Гражданина>
    <Поступления_на_основной_счет /><Поступления_наличных_средств />
  </Процедура_РИ></Сведения_о_процедуре>
</Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре>";

    [Fact]
    public void PersonalReportIsWrittenAsFnsFile()
    {
        var model = FnsReportValidator.loadAmaReport(Report);

        Assert.Equal("N_Иванов_ИС_(РИ)", FnsReportConverter.formatFileName(model, true));
        Файл document = FnsReportConverter.buildFnsFileDocument(model);

        var xml = new MemoryStream();
        new XmlSerializer(document.GetType()).Serialize(xml, document);
        xml.Position = 0;
        Assert.Null(FnsReportConverter.validateByXsdScheme(xml));
        XElement root = XElement.Parse(Encoding.UTF8.GetString(xml.ToArray()));
        Assert.Equal("Файл", root.Name.LocalName);
        Assert.Equal("5.01", (string)root.Attribute("ВерсФорм"));
        Assert.StartsWith("UT_OTCHAUDT_", (string)root.Attribute("ИдФайл"));
        XElement report = root.Element("Документ").Element("ОтчетАУ");
        Assert.Equal("2", (string)report.Attribute("ТипПроц"));
        Assert.Equal("Петров", (string)report.Element("СведАУ").Element("ФИО").Attribute("Фамилия"));
        Assert.Equal("Иванов", (string)report.Element("СвДолж").Element("СвДолжФЛ").Element("ФИО").Attribute("Фамилия"));
        XElement claim = report.Element("СвРазмТреб");
        Assert.Equal("ООО Ромашка", (string)claim.Element("СвКредЮЛ").Attribute("НаимОрг"));
        // The citizen's securities are classified by the title the property report gives their category.
        XElement asset = report.Element("СвИнвИмущ");
        Assert.Equal("Облигации", (string)asset.Element("НаимИмущ"));
        Assert.Equal("6", (string)asset.Attribute("ВидИмущ"));
    }

    private const string LegalReport = @"<Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре xmlns=""http://tempuri.org/report-scheme.xsd"">
  <Дата_отчета>05.03.2024</Дата_отчета>
  <Тип_процедуры>Конкурсное производство</Тип_процедуры>
  <Арбитражный_управляющий>
    <Фамилия>Петров</Фамилия><Имя>Пётр</Имя><Отчество>Петрович</Отчество><ИНН>771234567890</ИНН>
    <СРО><Наименование>СРО АУ</Наименование><ИНН>7701234567</ИНН></СРО>
    <Доп_страхование />
  </Арбитражный_управляющий>
  <Должник><Наименование>ООО Ромашка</Наименование><ИНН>7707083893</ИНН><Банковские_карты_должника /><Счета_должника /></Должник>
  <Судебное_дело><Даты><Введена_процедура>01.02.2024</Введена_процедура></Даты></Судебное_дело>
  <Привлеченные_специалисты /><Жалобы_На_Действия_АУ /><Информация_о_мерах />
  <Реестродержатель />
  <Формирование_реестра><Публикация_о_введении /><Дата_закрытия_реестра>5 марта 2024 г.</Дата_закрытия_реестра></Формирование_реестра>
  <Сведения_о_требованиях_кредиторов><Список_требований_кредиторов /></Сведения_о_требованиях_кредиторов>
  <Сведения_о_текущих_требованиях><Текущие_требования_очереди /></Сведения_о_текущих_требованиях>
  <Расходы_на_процедуру><Расходы /></Расходы_на_процедуру>
  <Сведения_о_процедуре><Процедура_КП><Поступившие_денежные_средства /></Процедура_КП></Сведения_о_процедуре>
</Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре>";

    [Fact]
    public void LegalEntityReportIsWrittenAsFnsFile()
    {
        var model = (GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)new XmlSerializer(
            typeof(GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)).Deserialize(new StringReader(LegalReport));

        Assert.Equal("N_ООО_Ромашка_(КП)", FnsReportConverter.formatFileName(model, true));
        Файл document = FnsReportConverter.buildFnsFileDocument(model);

        var xml = new MemoryStream();
        new XmlSerializer(document.GetType()).Serialize(xml, document);
        xml.Position = 0;
        Assert.Null(FnsReportConverter.validateByXsdScheme(xml));
        XElement report = XElement.Parse(Encoding.UTF8.GetString(xml.ToArray())).Element("Документ").Element("ОтчетАУ");
        Assert.Equal("1", (string)report.Attribute("ТипПроц"));
        Assert.Equal("ООО Ромашка", (string)report.Element("СвДолж").Element("СвДолжЮЛ").Attribute("НаимОрг"));
    }

    [Fact]
    public void RegistryCreditorWithNothingRepaidYetIsWrittenForACitizenAndForACompany()
    {
        // Nothing repaid yet: the paid amount and the repayment percentage are empty.
        var citizen = FnsReportValidator.loadAmaReport(Report.Replace(
            "<Погашено>0</Погашено><Процент_погашения>0</Процент_погашения>", "<Погашено></Погашено><Процент_погашения></Процент_погашения>"));
        var company = (GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)new XmlSerializer(
            typeof(GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ)).Deserialize(new StringReader(LegalReport.Replace(
            "<Список_требований_кредиторов />", "<Список_требований_кредиторов><ТребованиеКредитора><Признак_кредитора>true</Признак_кредитора><Наименование>ООО Ромашка</Наименование>"
            + "<Сумма>1000.50</Сумма><Погашено></Погашено><Процент_погашения></Процент_погашения><Дата_погашения></Дата_погашения></ТребованиеКредитора></Список_требований_кредиторов>")));

        foreach (Файл document in new[] { FnsReportConverter.buildFnsFileDocument(citizen), FnsReportConverter.buildFnsFileDocument(company) })
        {
            var xml = new MemoryStream();
            new XmlSerializer(document.GetType()).Serialize(xml, document);
            xml.Position = 0;
            Assert.Null(FnsReportConverter.validateByXsdScheme(xml));
            XElement claim = XElement.Parse(Encoding.UTF8.GetString(xml.ToArray())).Element("Документ").Element("ОтчетАУ").Element("СвРазмТреб");
            Assert.Equal("ООО Ромашка", (string)claim.Element("СвКредЮЛ").Attribute("НаимОрг"));
        }
    }
}
