' Defines a menu tool and a split (mixed) tool that reuse CustomToolSettings with the arrow part
' on and delegate measuring and painting to it. The mixed tool also decides which part of itself a
' point hits.
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

''' <summary>
''' Элемент меню
''' </summary>
''' <remarks></remarks>
Public Class CustomMenuTool
    Inherits MenuTool

    Dim _settings As CustomToolSettings

    Public Sub New()
        MyBase.New()
        Font = CustomToolSettings.TextFont
        _settings = New CustomToolSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        _settings.Paint(e)
    End Sub

End Class

''' <summary>
''' Элемент меню
''' </summary>
''' <remarks></remarks>
Public Class CustomMixedTool
    Inherits MixedTool

    Dim _settings As CustomToolSettings

    Public Sub New()
        MyBase.New()
        Font = CustomToolSettings.TextFont
        _settings = New CustomToolSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat) As Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
        _settings.Paint(e)
    End Sub


    Public Overrides Function HitTest(ByVal point As Point) As SmartItemSection
        ' Points up to 8 px before the arrow zone run the action, and the rest open the drop-down.
        ' For a width of 94, X up to 94-14-8=72 gives DoAction.
        If point.X <= Bounds.Width - _settings.ImageClipWidth - 8 Then
            Return SmartItemSection.DoAction
        End If
        Return SmartItemSection.ShowDropDown
    End Function

End Class
