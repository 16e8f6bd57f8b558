Public Class UpdateUserSettings6100
    Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings6100))
        m_version = New Version(6, 1, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal gridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case gridName
            Case "RegistryClaim grid"
                ' The adds at 22 and 24 and the updates at 21 and 23 together fill first arguments
                ' 21 through 24.
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(22, "about_receiving", "Получение", 70, True, True))
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(24, "about_inclusion", "Включение", 70, True, True))
        End Select



        Return MakeHashtable(List)
    End Function

    ''' <summary>
    ''' Only the RegistryClaim grid gets entries, and each one restates every constructor argument
    ''' for an existing field; any other grid name gets the table built from an empty list.
    ''' </summary>
    Public Overrides Function GetUpdateColumn(ByVal gridName As String) As Hashtable
        Dim List = New ArrayList

        Select Case gridName
            Case "RegistryClaim grid"
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(21, "comment", "Примечание", 200, True, False))
                ' This gives _review_sent, added in 4.1 with a different header, the header "В
                ' суд".
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(23, "_review_sent", "В суд", 70, True, True))
        End Select

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal gridName As String) As System.Collections.Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function
End Class
