Imports ManagerProcedureForms

''' <summary>
''' The stored list of registrars (ManagerRecordCollection), read back as StartupInfo reads it.
''' </summary>
Public Class ManagerRecordCollectionTests

    <Fact>
    Public Sub AnEmptyRecordEntryKeepsTheOtherRecords()
        Dim first As New ManagerRecord() With {.ContractNumber = "1"}
        Dim second As New ManagerRecord() With {.ContractNumber = "2"}
        ' An empty "mp" is what the collection's ToString writes for a record it could not serialize.
        Dim xml = $"<ms><mp>{first}</mp><mp></mp><mp>{second}</mp></ms>"

        Dim records = ManagerRecordCollection.FromXml(xml)

        Assert.Equal({"1", "2"}, records.Cast(Of ManagerRecord)().Select(Function(r) r.ContractNumber))
    End Sub
End Class
