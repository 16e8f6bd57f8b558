Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports GARTARO.MailMark.Forms

''' <summary>
''' The incoming mail's marks dialog as the program joins it (MailInController.MarkController, whose statistics
''' callback sends the dialog's sections), over a database made from the schema.
''' </summary>
<Collection("database")>
Public Class MailMarkTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()

    <Fact>
    Public Sub ASaveThatNamesAMarkAndChangesItsColourSavesIt()
        ' The section controllers' constructors load MainForm2 (WPF, which Mono lacks); MarkController uses none of their state.
        Dim controller = DirectCast(FormatterServices.GetUninitializedObject(GetType(CreditorClaims.MailInController)), CreditorClaims.MailInController)
        Using form As New Form()
            Dim page As New MailMarkExternal(form, controller.MarkController)
            page.Save("[{""codeNumber"":1,""name"":""Срочно"",""colorCode"":""#ff0000""}]")
        End Using
        Dim mark = controller.MarkController.GetMarks(True).Single()
        Assert.Equal("Срочно", mark.Name)
        Assert.Equal("#ff0000", mark.ColorCode)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
