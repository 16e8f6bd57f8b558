Imports System.Text
Imports System.Xml
Imports OBVEVO.Interop.Controllers

''' <summary>
''' A table row of the procedure export file, written and read by ExportImportProcedureController
''' as the procedure export and import do, here without indentation.
''' </summary>
Public Class ProcedureXmlRowTests

    <Fact>
    Public Sub ARowWithAVerticalTabIsWrittenAndReadBackPastAColumnTheTableLacks()
        Dim source As New DataTable("Workers")
        source.Columns.Add("note", GetType(String))
        source.Columns.Add("name", GetType(String))
        Dim text As New StringBuilder()
        Using writer = XmlWriter.Create(text, New XmlWriterSettings With {.ConformanceLevel = ConformanceLevel.Fragment})
            ExportImportProcedureController.WriteRowDataInXML(writer, source.Columns, source.Rows.Add("a" & vbVerticalTab & "b", "Иванов"), source.TableName)
        End Using
        Assert.Equal("<Workers><note>ab</note><name>Иванов</name></Workers>", text.ToString())

        Dim target As New DataTable("Workers")
        target.Columns.Add("name", GetType(String))
        Dim row = target.NewRow()
        Using reader = XmlReader.Create(New StringReader(text.ToString()), New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment})
            reader.Read()
            ExportImportProcedureController.FillDataInRow(reader, target.Columns, row)
        End Using
        Assert.Equal("Иванов", row("name"))
    End Sub

End Class
