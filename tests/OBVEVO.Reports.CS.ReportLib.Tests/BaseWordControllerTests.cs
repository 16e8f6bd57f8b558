using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.Tests
{
    public class BaseWordControllerTests
    {
        [Fact]
        public void ABookmarkInsertedAfterADeletedOneKeepsTheOthers()
        {
            var word = new Word.ApplicationClass();
            word.Documents.Add();
            var controller = new FieldsController(word);
            for (int i = 0; i < 4; i++)
                controller.InsertBookMarkField("Сумма", "«Сумма»");
            object deleted = "Сумма1";
            word.ActiveDocument.Bookmarks.Item(ref deleted).Delete();

            controller.InsertBookMarkField("Сумма", "«Сумма»");

            Assert.Equal(4, word.ActiveDocument.Bookmarks.Count);
        }
    }
}
