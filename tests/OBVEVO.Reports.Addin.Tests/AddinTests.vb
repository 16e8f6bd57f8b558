Imports System.IO
Imports Microsoft.Office.Core
Imports OBVEVO.Reports.Addin
Imports Word = Microsoft.Office.Interop.Word

''' <summary>The add-in as Word starts it (OnConnection, then OnStartupComplete), in the Word stand-in.</summary>
Public Class AddinTests

    Private Shared Function Find(controls As CommandBarControls, test As Func(Of CommandBarControl, Boolean)) As CommandBarControl
        For Each control As CommandBarControl In controls
            If test(control) Then Return control
            If TypeOf control Is CommandBarPopup Then
                Dim found = Find(DirectCast(control, CommandBarPopup).Controls, test)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>"Проверить параметры" outlines a field the add-in inserted as valid (green); saving takes the outline off,
    ''' and the shading button of the window's setting starts pressed.</summary>
    <Fact>
    Public Sub ValidateMarksAnInsertedFieldValidAndTheSaveClearsTheMark()
        Dim wordApp As New Word.ApplicationClass()
        Dim document As Word.Document = wordApp.Documents.Add()
        Dim addin As New OfficeConnection()
        addin.OnConnection(wordApp, Nothing, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        Dim bar = wordApp.CommandBars.Cast(Of CommandBar)().Single(Function(b) b.Name = "Параметры документов AMA")

        DirectCast(Find(bar.Controls, Function(c) TypeOf c Is CommandBarButton AndAlso c.Tag.StartsWith("LORDATEC.")), CommandBarButton).Execute()
        DirectCast(Find(bar.Controls, Function(c) c.Tag = WordController.Commands.Validate), CommandBarButton).Execute()
        Dim field As Word.Field = document.Fields.Item(1)
        Assert.Equal(Word.WdColor.wdColorGreen, field.Result.Font.Borders.OutsideColor)
        Assert.Equal(MsoButtonState.msoButtonDown, DirectCast(Find(bar.Controls, Function(c) c.Tag = WordController.Commands.WhenSelected), CommandBarButton).State)

        document.SaveAs(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".docx"))
        Assert.Equal(Word.WdLineStyle.wdLineStyleNone, field.Result.Font.Borders.OutsideLineStyle)
    End Sub
End Class
