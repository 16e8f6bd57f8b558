' Shared drawing colours and brushes for the grids: ThemeColors names the palette, and GridBrushes
' wraps several colours in SolidBrush objects created once per process.
Imports OBVEVO.Common

Namespace CreditorClaims

    Friend NotInheritable Class ThemeColors
        Public Shared TextColor As Color = Color.Black
        Public Shared AlertColor As Color = Color.FromArgb(212, 59, 64)
        Public Shared AccentColor As Color = Color.FromArgb(25, 134, 190)
        Public Shared MutedColor As Color = Color.DarkGray
        Public Shared BackgroundColor As Color = Color.White
        Public Shared LightBorderColor As Color = Color.LightGray
        Public Shared GridLineColor As Color = Color.FromArgb(153, 153, 153)

        Public Sub New()

        End Sub
    End Class

    Friend NotInheritable Class GridBrushes
        ''' <summary>
        ''' These brushes are shared by every paint call. GridTextColumn and GridCheckColumn use
        ''' them for the current row, so no caller may dispose them or flag them for disposal.
        ''' </summary>
        Friend Shared WhiteBrush As New SolidBrush(Color.White)
        Friend Shared DarkRedBrush As New SolidBrush(Color.DarkRed)
        Friend Shared LightGrayBrush As New SolidBrush(Color.LightGray)
        Friend Shared RedBrush As New SolidBrush(Color.Red)
        Friend Shared AccentBrush As New SolidBrush(ThemeColors.AccentColor)
        Friend Shared GrayBrush As New SolidBrush(Color.Gray)
        Friend Shared DarkGreenBrush As New SolidBrush(Color.DarkGreen)
        ''' <summary>
        ''' This colour is read from the validation context once, when the class is first used, so
        ''' later changes to it are not picked up.
        ''' </summary>
        Friend Shared BadValueBrush As New SolidBrush(Validation.ValidationContext.GetBadValueColor())

        Private Sub New()

        End Sub
    End Class

End Namespace
