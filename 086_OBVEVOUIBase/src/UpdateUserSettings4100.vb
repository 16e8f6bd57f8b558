Imports Xceed.Grid

Public Class UpdateUserSettings4100
    Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings4100))
        m_version = New Version(4, 1, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList

        Select Case GridName
            Case "RegistryClaim grid"
                List.Add(New Common.CS.UI.Grids.ColumnInfo(20, "_review_sent", "Отзыв/Возражение", 70, True, True, Common.CS.UI.Grids.GridColumnTypes.String, CType(1, SortDirection), 20))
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

    Public Overrides Sub Update(GridName As String)
        Select Case GridName
            ' Both Cur grids finish after their renames without calling MyBase.Update; only the
            ' Case Else grids reach it.
            Case "RegistryClaimCur grid"
                ' The four renames are independent because no target name equals a later source
                ' name, so each field is rewritten at most once and the call order does not
                ' matter.
                UpdateField("_sum_paid", "_confirmed_sum_paid", GridName)
                UpdateField("_paid_percent", "_confirmed_paid_percent", GridName)
                UpdateField("_sum_rest", "_confirmed_sum_rest", GridName)
                UpdateField("_rest_percent", "_confirmed_rest_percent", GridName)
            ' This grid's targets differ from the claim grid's: they have no leading underscore,
            ' and the two percent fields end in percents.
            Case "RegistryCreditorCur grid"
                UpdateField("_paid_sum", "confirmed_paid_sum", GridName)
                UpdateField("_paid_percent", "confirmed_paid_percents", GridName)
                UpdateField("_sum_rest", "confirmed_rest_sum", GridName)
                UpdateField("_rest_percent", "confirmed_rest_percents", GridName)
            Case Else
                MyBase.Update(GridName)
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Each call rescans every column node of the grid, so four calls make four passes; a column
    ''' whose field text matches fromName exactly is renamed in place.
    ''' </summary>
    Private Sub UpdateField(fromName As String, toName As String, GridName As String)
        Dim sectionColumn As Xml.XmlNodeList = GetSectionColumnSettings(GridName)
        For Each column As Xml.XmlNode In sectionColumn
            Dim childColumnNode As Xml.XmlNode = GetChildColumNode(column, "field")
            If childColumnNode.InnerText = fromName Then
                childColumnNode.InnerText = toName
            End If
        Next
    End Sub


End Class
