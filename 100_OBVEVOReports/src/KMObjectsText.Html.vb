Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS.ReportLib

''' <summary>
''' The page of the estate list (EItemList's "Список имущества КМ"): every group of the procedure's
''' estate that holds items, system groups first, then the user's groups, each with its heading and
''' list; the receivables where their group stands.
''' </summary>
Partial Public Class KMObjectsText

    ''' <summary>The page in a temporary HTML file; Nothing when the estate holds nothing.</summary>
    Public Function GenerateHtml(manProcId As Guid) As TempHtmlData
        Dim groupDS As ItemGroupDS = Data.BO.ItemGroupBO.GetList(manProcId)
        Dim groupsNames As New Dictionary(Of Guid, String)
        AddPersonalGroupsNames(groupDS, groupsNames)
        AddGroupsNames(groupDS, groupsNames)

        Dim body As New IO.StringWriter()
        Dim bankInfoDict As New Dictionary(Of Guid, BankInfo)
        Dim debtsId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt)
        Dim showAllId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.ShowAll)
        For Each groupId In groupsNames.Keys
            If groupId = showAllId Then Continue For
            If groupId = debtsId Then
                WriteDebitorDebt(body, manProcId)
            ElseIf groupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.BankDepositeAccounts) Then
                WriteBankDepositeAccountsKMText(body, manProcId, groupId, bankInfoDict, groupsNames)
            Else
                WriteObjects(body, manProcId, groupId, groupsNames)
            End If
        Next
        If body.GetStringBuilder().Length = 0 Then Return Nothing

        Dim fileName As String = IO.Path.Combine(Settings.Instance.TempFolder, $"kmObjects_temp_{Guid.NewGuid()}.html")
        Using writer = New IO.StreamWriter(fileName, False, Text.Encoding.UTF8)
            writer.WriteLine("<html>")
            writer.WriteLine("  <body>")
            writer.Write(body.ToString())
            writer.WriteLine("  </body>")
            writer.WriteLine("</html>")
        End Using
        Return New TempHtmlData(fileName)
    End Function

End Class
