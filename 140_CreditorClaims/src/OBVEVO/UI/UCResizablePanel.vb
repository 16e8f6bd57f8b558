' Panel that lays its children out left to right in one row, measuring the rightmost child first
' so the right-hand children claim width before those to their left.
Imports System.Windows

Namespace OBVEVO.UI

    Public Class UCResizablePanel
        Inherits System.Windows.Controls.Panel

        Public Sub New()
        End Sub

        Protected Overrides Function MeasureOverride(ByVal availableSize As System.Windows.Size) As System.Windows.Size
            Dim totalWidth As Double = 0
            Dim maxHeight As Double = 0
            ' Each child is offered only the width still left over, never less than zero. For
            ' example, with 300 available and the last child wanting 200, the child before it is
            ' offered 100. The height is the available height, or the tallest child's height when
            ' the height is unbounded.
            For index As Integer = Children.Count - 1 To 0 Step -1
                Dim child As UIElement = Children(index)
                child.Measure(New System.Windows.Size(Math.Max(availableSize.Width - totalWidth, 0), availableSize.Height))
                totalWidth += child.DesiredSize.Width
                maxHeight = Math.Max(maxHeight, child.DesiredSize.Height)
            Next
            Return New System.Windows.Size(totalWidth, If(Double.IsInfinity(availableSize.Height), maxHeight, availableSize.Height))
        End Function

        Protected Overrides Function ArrangeOverride(ByVal finalSize As System.Windows.Size) As System.Windows.Size
            Dim left As Double = 0
            For Each child As UIElement In Children
                child.Arrange(New Rect(left, 0, child.DesiredSize.Width, child.DesiredSize.Height))
                left += child.DesiredSize.Width
            Next
            Return finalSize
        End Function
    End Class

End Namespace
