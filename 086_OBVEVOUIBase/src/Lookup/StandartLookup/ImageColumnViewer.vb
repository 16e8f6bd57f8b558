' Paints a small green dot in the analytics image column for each row whose analytics_id cell
' holds a non-empty value.
Imports System
Imports System.Windows
Imports Xceed.Grid
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports OBVEVO.UIBase.Lookup.LookupAnalyticsAPI

Namespace Lookup.StandartLookup
    ''' <summary>
    ''' ImageColumnViewer
    ''' </summary>
    Public Class ImageColumnViewer
        Inherits ViewRowBase

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
            If cell.AccessibleName = LookupAnalyticsColumnInfo.analytics_image Then
                ' DBNull is tested first because CStr on DBNull throws; a Nothing value is caught
                ' by IsNullOrEmpty.
                If Not IsDBNull(cell.ParentRow.Cells(LookupAnalyticsColumnInfo.id).Value) AndAlso _
                    Not String.IsNullOrEmpty(CStr(cell.ParentRow.Cells(LookupAnalyticsColumnInfo.id).Value)) Then
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    ' The 5 by 5 dot sits at fractions of the column width and row height: width
                    ' 90 and height 20 give x 60 and y 8.
                    e.Graphics.FillEllipse(Brushes.LimeGreen, CInt(cell.ParentColumn.Width / 1.5), CInt(cell.ParentRow.Height / 2.5), 5, 5)
                End If
            End If
            Return True
        End Function
    End Class
End Namespace
