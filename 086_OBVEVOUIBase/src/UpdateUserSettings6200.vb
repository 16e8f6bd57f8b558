''' <summary>
''' Upgrade step for version 6.2.0.0. Only MailOut grid gains the _status column.
''' </summary>
Public Class UpdateUserSettings6200
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings6200))
        m_version = New Version(6, 2, 0, 0)
    End Sub

    ''' <summary>
    ''' Any grid name other than MailOut grid yields the table built from an empty list, and
    ''' visibale does not change what is returned.
    ''' </summary>
    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName
            Case "MailOut grid"
                List.Add(New Common.CS.UI.Grids.ColumnInfo(7, "_status", "Состояние", 100, True, True))
        End Select

        Return MakeHashtable(List)
    End Function

    ''' <summary>
    ''' The update and delete answers are empty for every grid, so this step only adds.
    ''' </summary>
    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim List As New ArrayList

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        Return New Specialized.StringCollection()
    End Function


End Class
