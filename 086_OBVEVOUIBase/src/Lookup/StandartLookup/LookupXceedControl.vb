' Assigns cell viewers to the lookup grid: every non-Boolean column gets ViewRowBase and the
' analytics image column gets the dot-drawing ImageColumnViewer.
Imports System
Imports System.Windows
Imports Xceed.Grid
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace Lookup.StandartLookup
    Public Class LookupXceedControl : Inherits BaseXceedListControl
        Public Sub New()
            MyBase.New()
        End Sub
        Protected Overrides Sub SetCellViewers()
            For Each actColumn As Column In Grid.Columns
                If actColumn.DataType IsNot GetType(Boolean) Then
                    actColumn.CellViewer = New ViewRowBase
                End If
                ' Runs after the generic assignment so it replaces it, whatever the column's data
                ' type.
                If actColumn.FieldName = LookupAnalyticsAPI.LookupAnalyticsColumnInfo.analytics_image Then actColumn.CellViewer = New ImageColumnViewer
            Next
        End Sub
    End Class
End Namespace
