Imports System.Xml

Public Class UpdateUserSettings5100
    Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings5100))
        m_version = New Version(5, 1, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim List As New ArrayList
        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection
    End Function

    Public Overrides Sub Update(GridName As String)
        Select Case GridName
            ' Neither renaming branch calls MyBase.Update; only the grids in Case Else reach it.
            Case "RegistryClaim grid"
                UpdateField("_sum_paid", "_confirmed_sum_paid", GridName)
                UpdateField("_paid_percent", "_confirmed_paid_percent", GridName)
                UpdateField("_sum_rest", "_confirmed_sum_rest", GridName)
                UpdateField("_rest_percent", "_confirmed_rest_percent", GridName)
            Case "RegistryCreditor grid"
                ' RegistryCreditor's source names differ from RegistryClaim's only in _paid_sum,
                ' yet both grids end up with the same _confirmed_ target names.
                UpdateField("_paid_sum", "_confirmed_sum_paid", GridName)
                UpdateField("_paid_percent", "_confirmed_paid_percent", GridName)
                UpdateField("_sum_rest", "_confirmed_sum_rest", GridName)
                UpdateField("_rest_percent", "_confirmed_rest_percent", GridName)

            Case Else
                MyBase.Update(GridName)
                Return

        End Select
    End Sub

    Private Sub UpdateField(fromName As String, toName As String, GridName As String)
        Dim sectionColumn As XmlNodeList = GetSectionColumnSettings(GridName)
        For Each column As XmlNode In sectionColumn
            Dim childColumnNode As XmlNode = GetChildColumNode(column, "field")
            ' Exact match on the field text: a column whose field is _sum_rest becomes
            ' _confirmed_sum_rest, and because no target is also a source, no field is renamed
            ' twice.
            If childColumnNode.InnerText = fromName Then
                childColumnNode.InnerText = toName
            End If
        Next
    End Sub

End Class
