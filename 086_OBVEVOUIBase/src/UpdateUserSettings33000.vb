Imports System.Xml

Public Class UpdateUserSettings33000
Inherits BaseUpdateUserSettings

    Public Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings33000))
        m_version = New Version(3, 30, 0, 0)
    End Sub

    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim List As New ArrayList


        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable

        Dim List As New ArrayList

        Select Case GridName
            Case "AccountingIncome grid"
                List.Add(New OBVEVO.Common.CS.UI.Grids.ColumnInfo(1, "account_name", "Учётная группа", 200, True, True, Common.CS.UI.Grids.GridColumnTypes.String))
        End Select


        Return MakeHashtable(List)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
        Return New Specialized.StringCollection()
    End Function

    Public Overrides Sub Update(GridName As String)
        Select Case GridName

            Case "RegistryClaimCur grid"
                ' RegistryClaimCur only renames and never reaches MyBase.Update, unlike the other
                ' branches.
                UpdateField("info_about_account_transaction", "_additional_info", GridName)


            Case "AccountingIncome grid"
                UpdateField("info_about_queue", "_additional_info", GridName)

                ' For AccountingIncome the rename is applied first, and the base Update runs
                ' afterwards for the same grid.
                MyBase.Update(GridName)
                Return

            Case Else
                MyBase.Update(GridName)
                Return

        End Select

    End Sub

    Private Sub UpdateField(fromName As String, toName As String, GridName As String)
        Dim sectionColumn As XmlNodeList = GetSectionColumnSettings(GridName)
        For Each column As XmlNode In sectionColumn
            Dim childColumnNode As XmlNode = GetChildColumNode(column, "field")
            ' Matches the whole field text exactly: every column whose field equals fromName is
            ' rewritten, so info_about_queue becomes _additional_info while other columns stay as
            ' they are.
            If childColumnNode.InnerText = fromName Then
                childColumnNode.InnerText = toName
            End If
        Next
    End Sub


End Class
