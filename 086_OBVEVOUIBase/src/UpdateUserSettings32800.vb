Public Class UpdateUserSettings32800
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32800))
        m_version = New Version(3, 28, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName
            Case "MassaAllByList grid", "MassaAllByGroup grid"
                List.Add(New Common.CS.UI.Grids.ColumnInfo(7, "owned_by_mortgagee", "Оставлено за залоговым кредитором", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

        End Select


        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable

        Dim List As New ArrayList

        ' The list stays empty for every grid name, so MakeHashtable always receives an empty list
        ' here.
        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function
End Class
