' Panel that lays its children out in one row from left to right, each at its desired size.
Imports System.Windows

Namespace OBVEVO.UI



    Public Class UCResizablePanel
        Inherits System.Windows.Controls.Panel


        Protected Overrides Function MeasureOverride(ByVal availableSize As System.Windows.Size) As System.Windows.Size
            Dim usedWidth As Double = 0
            Dim usedHeight As Double = 0

            ' Children are measured last to first, each offered the width the later ones left, so
            ' the last child claims space first. Example: with width 300, if the last child wants
            ' 200, the one before it is offered 100. The reported height is the available height
            ' unless that is infinite.
            For i = Me.Children.Count - 1 To 0 Step -1
                Dim oneChild As UIElement = Me.Children(i)

                oneChild.Measure(New System.Windows.Size(System.Math.Max(availableSize.Width - usedWidth, 0),
                        availableSize.Height))

                usedWidth += oneChild.DesiredSize.Width
                usedHeight = System.Math.Max(usedHeight, oneChild.DesiredSize.Height)
            Next i

            Return New System.Windows.Size(usedWidth, If(Double.IsInfinity(availableSize.Height), usedHeight, availableSize.Height))
        End Function

        Protected Overrides Function ArrangeOverride(ByVal finalSize As System.Windows.Size) As System.Windows.Size
            Dim usedWidth As Double = 0
            For Each oneChild As UIElement In Me.Children
                oneChild.Arrange(New Rect(usedWidth, 0, oneChild.DesiredSize.Width, oneChild.DesiredSize.Height))

                usedWidth += oneChild.DesiredSize.Width
            Next oneChild

            Return finalSize
        End Function
    End Class

End Namespace
