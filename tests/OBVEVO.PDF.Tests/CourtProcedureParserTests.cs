using System;
using System.IO;
using iTextSharp.text;
using iTextSharp.text.pdf;
using OBVEVO.Data;
using OBVEVO.Domain.Procedures;
using OBVEVO.PDF.Utils.Parser;
using Xunit;

namespace OBVEVO.PDF.Tests
{
    public class CourtProcedureParserTests
    {
        private static readonly string[] Decision =
        {
            "АРБИТРАЖНЫЙ СУД ГОРОДА МОСКВЫ",
            "ОПРЕДЕЛЕНИЕ",
            "г. Москва Дело № А40-12345/21-44-55 Б",
            "15 марта 2021 г.",
            "Резолютивная часть определения объявлена 10 марта 2021 г.",
            "Арбитражный суд города Москвы в составе судьи Иванова И. И., рассмотрев заявление",
            "ООО «Кредитор» (ИНН 7700000001) о признании несостоятельным (банкротом)",
            "ООО «Ромашка» (ИНН 7701234567, ОГРН 1027700000000),",
            "ОПРЕДЕЛИЛ:",
            "Ввести в отношении ООО «Ромашка» процедуру наблюдения.",
            "Утвердить временному управляющему вознаграждение в размере 30 000 руб. ежемесячно.",
            "Назначить судебное заседание по рассмотрению дела по существу на 20 июля 2021 г. на 10 час. 30 мин.",
        };

        /// <summary>A decision typed into a PDF, as the court publishes it, read back through PdfHelper.</summary>
        [Fact]
        public void ParsesTheFieldsOfACourtDecisionPdf()
        {
            string fileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".pdf");
            try
            {
                using (FileStream stream = new FileStream(fileName, FileMode.Create))
                {
                    Document document = new Document();
                    PdfWriter.GetInstance(document, stream);
                    document.Open();
                    BaseFont baseFont = BaseFont.CreateFont("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", BaseFont.IDENTITY_H, BaseFont.EMBEDDED);
                    foreach (string line in Decision)
                        document.Add(new Paragraph(line, new Font(baseFont, 10)));
                    document.Close();
                }

                CourtProcedureInfo info = new CourtProcedureParser(PdfHelper.OpenPDF(fileName)).ParseCourtDocument("");

                Assert.Equal("А40-12345/21-44-55", info.OrderNumber);
                Assert.Equal("Арбитражный суд города Москвы", info.CourtName);
                Assert.Equal("Иванова И. И.", info.JudgeName);
                Assert.Equal("15.03.2021", info.OrderDate);
                Assert.Equal("10.03.2021", info.DateResolution);
                Assert.Equal(new[] { "20.07.2021", "10", "30" }, new[] { info.NextSessionDate, info.NextSessionTimeHours, info.NextSessionTimeMinutes });
                Assert.Equal("30000", info.Cost);
                Assert.Equal(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew), info.ProcedureType);
                Assert.Equal("7701234567", info.Debtor.Inn);
                Assert.Equal("1027700000000", info.Debtor.Ogrn);
                Assert.Equal("ООО «Ромашка»", info.Debtor.ShortName);
                Assert.False(info.Debtor.IsPhysical);
            }
            finally
            {
                File.Delete(fileName);
            }
        }
    }
}
