Imports OBVEVO.Data.DeptorDSTableAdapters

Namespace BO

    ''' <summary>The debtors (Deptor rows): reading, creating, saving, deleting.</summary>
    Public NotInheritable Class DeptorBO

        ''' <summary>The category of a debtor who is a citizen.</summary>
        Public Const PhysicalCategory As String = "Физическое лицо"
        ''' <summary>The category of a debtor who is a developer (builder).</summary>
        Public Const BuilderCategory As String = "Застройщик"

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Dim adapter As New DeptorTableAdapter() With {.Connection = connection}
            adapter.FillById(result.Deptor, deptorId)
            Return result
        End Function

        Public Shared Function GetByManprocId(ByVal manProcId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Dim adapter As New DeptorTableAdapter() With {.Transaction = transaction}
            adapter.FillByManProcId(result.Deptor, manProcId)
            Return result
        End Function

        ''' <summary>All debtors, or only those with a procedure that is not closed.</summary>
        Public Shared Function GetAll(ByVal showAll As Boolean, Optional ByVal connection As IDbConnection = Nothing) As DeptorDS
            Dim result As New DeptorDS()
            Dim adapter As New DeptorTableAdapter() With {.Connection = connection}
            adapter.Fill(result.Deptor, showAll)
            Return result
        End Function

        ''' <summary>A new debtor row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewDeptorRow(ByVal ds As DeptorDS) As DeptorDS.DeptorRow
            Dim row As DeptorDS.DeptorRow = ds.Deptor.NewDeptorRow()
            row.deptor_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the new debtor of the data set (its first row) and returns its id.</summary>
        Public Shared Function Create(ByVal ds As DeptorDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As DeptorDS.DeptorRow = ds.Deptor(0)
            If row.RowState = DataRowState.Detached Then ds.Deptor.AddDeptorRow(row)
            If row.deptor_id = Guid.Empty Then row.deptor_id = Guid.NewGuid()
            Dim adapter As New DeptorTableAdapter() With {.Transaction = transaction}
            adapter.Update(ds.Deptor)
            Return row.deptor_id
        End Function

        ''' <summary>Writes the changed debtor rows.</summary>
        Public Shared Sub Update(ByVal ds As DeptorDS, Optional ByVal useNewMethod As Boolean = False)
            Dim adapter As New DeptorTableAdapter()
            adapter.Update(ds.Deptor)
        End Sub

        Public Shared Sub Delete(ByVal deptorId As Guid)
            Dim ds As DeptorDS = GetById(deptorId)
            For Each row As DeptorDS.DeptorRow In ds.Deptor.ToList()
                row.Delete()
            Next
            Dim adapter As New DeptorTableAdapter()
            adapter.Update(ds.Deptor)
        End Sub

        ''' <summary>True for a debtor who is a citizen (category "Физическое лицо").</summary>
        Public Shared Function IsPhysical(ByVal row As DeptorDS.DeptorRow) As Boolean
            Return Not row.IscategoryNull() AndAlso row.category = PhysicalCategory
        End Function

        Public Shared Function IsBuilder(ByVal row As DeptorDS.DeptorRow) As Boolean
            Return Not row.IscategoryNull() AndAlso row.category = BuilderCategory
        End Function

        ''' <summary>True for a debtor who is a developer; False for none or an unknown one.</summary>
        Public Shared Function IsBuilder(ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            If deptorId = Guid.Empty Then Return False
            Dim ds As New DeptorDS()
            Dim adapter As New DeptorTableAdapter() With {.Transaction = transaction}
            adapter.FillById(ds.Deptor, deptorId)
            Return ds.Deptor.Count > 0 AndAlso IsBuilder(ds.Deptor(0))
        End Function

        ''' <summary>The debtor's name: a citizen's last, first and middle name, else the name.</summary>
        Public Shared Function GetDeptorName(ByVal deptorId As Guid, Optional ByVal connection As IDbConnection = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim ds As New DeptorDS()
            Dim adapter As New DeptorTableAdapter() With {.Connection = connection, .Transaction = transaction}
            adapter.FillById(ds.Deptor, deptorId)
            If ds.Deptor.Count = 0 Then Return String.Empty
            Dim row As DeptorDS.DeptorRow = ds.Deptor(0)
            If IsPhysical(row) Then
                Dim parts As String() = {If(row.Islast_nameNull(), "", row.last_name), If(row.Isfirst_nameNull(), "", row.first_name), If(row.Ismiddle_nameNull(), "", row.middle_name)}
                Dim fio As String = String.Join(" ", parts.Where(Function(p) p.Trim() <> "").Select(Function(p) p.Trim()))
                If fio <> "" Then Return fio
            End If
            Return If(row.IsnameNull(), String.Empty, row.name)
        End Function

    End Class

End Namespace
