Imports System.IO
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO

''' <summary>The procedure list print (ReportBO) for the procedure of the fixture.</summary>
Partial Public Class RegistryAndEstateTests

    <Fact>
    Public Sub ProcedureListNamesTheNextMeetingWhenAnotherMeetingHasNoDate()
        SchemaDatabase.Execute("UPDATE Deptor SET post_index = '', region1 = '', city = '', a_address = 'Москва' WHERE deptor_id = @p0", _deptorId)
        SchemaDatabase.Execute("INSERT INTO Assembly (assembly_id, manproc_id, type) VALUES (@p0, @p1, @p2)", Guid.NewGuid(), _manProcId, CInt(AssemblyType.Creditors))
        SchemaDatabase.Execute("INSERT INTO Assembly (assembly_id, manproc_id, type, is_absentee, assembly_date) VALUES (@p0, @p1, @p2, false, @p3)",
                Guid.NewGuid(), _manProcId, CInt(AssemblyType.Creditors), New Date(2100, 3, 5, 10, 0, 0))
        Dim document As String = Nothing

        Assert.Empty(Print(Sub() ReportBO.PrintManagerProcedureList(ViewManagerProcedureListBO.GetManagerProcedureList(True).ViewManagerProcedureList.ToList()), "Список_процедур_*.xls", document))

        Assert.Contains("05.03.2100 10:00, собрание кредиторов (очное)", File.ReadAllText(document))
        File.Delete(document)
    End Sub

End Class
