' Turns the visible state of an Xceed grid into report elements: column elements with widths
' scaled to a fixed total, then row elements. Rows come either from walking the grid's group tree
' or, without grouping, from the sorted data rows. Entries matching the queueString constant are
' left out, by group title at the top group level and by the bound CreditorClaimDataTable's queue
' field in flat mode. EType and EData are small wrappers: EType emits a type attribute and one
' EData child carrying a data string.
Imports System.Math
Imports System.Collections
Imports System.Collections.Generic

Imports Xceed.Grid

Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Data

Imports OBVEVO.Reports.CS

Public Class ERegistryClaimGrid
    Inherits ReportLib.Element

    ''' <summary>
    ''' Total width shared out among the visible columns in proportion to their grid widths.
    ''' </summary>
    Private Const grid As Double = 738
    Private Const queueString As String = "Нерассмотренные заявления"
    Private Const tagName As String = "grid"

    Public Sub New()
        MyBase.New(tagName, ReportLib.ElementKind.Element, "Список объектов из грида РТК")
    End Sub

    <ReportLib.ElementAttribute("orientation", "landscape")>
    Protected orientation As ReportLib.Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' A missing context or one of the wrong type makes evaluation return without adding
        ' children or changing orientation.
        If context Is Nothing OrElse Not TypeOf context Is CGridContext Then Return

        Dim gridcontext As CGridContext = TryCast(context, CGridContext)

        orientation.Eval(If(gridcontext.isLandscapePage, "landscape", "portrait"))

        AddColumns(gridcontext.visColumns)

        If gridcontext.grid.Groups.Count > 0 Then
            ' Если в гриде установлена группировка, идем по группам
            For Each group As Xceed.Grid.Group In gridcontext.grid.Groups
                ' Only top-level groups are filtered by title; AddGroup does not filter subgroups
                ' this way.
                If CType(group, Xceed.Grid.Group).Title <> queueString Then
                    AddGroup(group)
                End If
            Next
        Else
            ' Иначе отображаем записи без группировки
            Dim table As CreditorRegistryDS.CreditorClaimDataTable = gridcontext.grid.DataSource
            For Each dr As Xceed.Grid.DataRow In gridcontext.grid.GetSortedDataRows(False)
                ' The code treats DataSource as a CreditorClaimDataTable and uses dr.Index as the
                ' position in that table to read the queue field.
                If Not (table(dr.Index)._queueString = queueString) Then
                    AppendChild(New EGridRow(dr))
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Widths are proportional: columns of 100, 200 and 300 give a total of 600 and scaled widths
    ''' of 123, 246 and 369; Math.Round rounds halves to the even number.
    ''' </summary>
    Private Sub AddColumns(ByVal columns As SortedList)
        Dim i As Integer

        Dim full_width As Integer = 0

        i = 0
        Do While i < columns.Count
            full_width = full_width + CType(columns.GetByIndex(i), Column).Width
            System.Threading.Interlocked.Increment(i)
        Loop


        ' отображаем колонки
        i = 0
        Do While i < columns.Count
            Dim c As Column = CType(columns.GetByIndex(i), Column)

            Me.AppendChild(New EGridColumn(c, Round(grid * c.Width / full_width)))

            System.Threading.Interlocked.Increment(i)
        Loop
    End Sub

    Private Sub AddGroup(ByVal group As Xceed.Grid.Group)
        ' Each level of nesting indents by 8 non-breaking spaces, so a level-2 group gets 16.
        Dim GroupName As String = If(group.Level > 0, New String(ChrW(160), 8 * group.Level), "")
        GroupName &= CType(group.HeaderRows(0), GroupManagerRow).Title

        AppendChild(New EGridRow(GroupName))

        ' Записываем подгруппы
        If group.Groups.Count > 0 Then
            For Each subgroup As Xceed.Grid.Group In group.Groups
                AddGroup(subgroup)
            Next
        Else
            ' или записи
            For Each dr As Xceed.Grid.DataRow In group.GetSortedDataRows(False)
                AppendChild(New EGridRow(dr))
            Next
        End If
    End Sub

End Class

''' <summary>
''' Carries one string, which _Eval writes into the "data" attribute.
''' </summary>
Class EData
    Inherits ReportLib.Element

    Protected data As String

    Public Sub New(ByVal data As String)
        MyBase.New("data", ReportLib.ElementKind.Element, "")
        Me.data = data
    End Sub

    <ReportLib.ElementAttribute("data", "")>
    Friend type As ReportLib.Attribute
    Protected Overrides Sub _Eval(ByVal context As Object)
        type.Value = data
    End Sub
End Class

Class EType
    Inherits ReportLib.Element

    Protected type As String
    Protected data As String

    Public Sub New(ByVal type As String, ByVal data As String)
        MyBase.New("type", ReportLib.ElementKind.Element, "")
        Me.type = type
        Me.data = data
    End Sub

    <ReportLib.ElementAttribute("type", "General")>
    Friend type_ As ReportLib.Attribute
    ''' <summary>
    ''' Every evaluation sets the type attribute and appends one new EData child.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        type_.Value = type
        AppendChild(New EData(data))
    End Sub


End Class
