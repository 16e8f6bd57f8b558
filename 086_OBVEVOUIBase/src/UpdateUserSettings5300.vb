Public Class UpdateUserSettings5300
    Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings5300))
        m_version = New Version(5, 3, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName
            Case "MailIn grid"
                ' Uses the six-argument ColumnInfo form, without the column type that the other
                ' entries pass.
                List.Add(New Common.CS.UI.Grids.ColumnInfo(3, "code_mark", "Метка", 30, True, True))
        End Select
        Return MakeHashtable(List)
    End Function


    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim List As New ArrayList

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function
End Class
