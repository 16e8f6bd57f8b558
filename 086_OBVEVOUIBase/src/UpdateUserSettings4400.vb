Public Class UpdateUserSettings4400
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings4400))
        m_version = New Version(4, 4, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        ' Names other than the two registry grids fall through, and the table is built from an
        ' empty list.
        Select Case GridName
            Case "RegistryClaim grid"
                ' RegistryClaim and RegistryClaimCur get the same three fields in the same order,
                ' at first arguments 4–6 and 2–4.
                List.Add(New Common.CS.UI.Grids.ColumnInfo(4, "_inn", "ИНН", 200, True, False, Common.CS.UI.Grids.GridColumnTypes.String))
                List.Add(New Common.CS.UI.Grids.ColumnInfo(5, "_ogrn", "ОГРН(ИП)", 200, True, False, Common.CS.UI.Grids.GridColumnTypes.String))
                ' _bank_details omits the column-type argument that the other two entries pass.
                List.Add(New Common.CS.UI.Grids.ColumnInfo(6, "_bank_details", "Банковские реквизиты", 200, True, False))
            Case "RegistryClaimCur grid"
                List.Add(New Common.CS.UI.Grids.ColumnInfo(2, "_inn", "ИНН", 200, True, False, Common.CS.UI.Grids.GridColumnTypes.String))
                List.Add(New Common.CS.UI.Grids.ColumnInfo(3, "_ogrn", "ОГРН(ИП)", 200, True, False, Common.CS.UI.Grids.GridColumnTypes.String))
                List.Add(New Common.CS.UI.Grids.ColumnInfo(4, "_bank_details", "Банковские реквизиты", 200, True, False))
        End Select

        Return MakeHashtable(List)
    End Function

    ''' <summary>
    ''' Every grid name gets the table built from an empty list, so nothing is listed for update
    ''' here.
    ''' </summary>
    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim List As New ArrayList

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function
End Class
