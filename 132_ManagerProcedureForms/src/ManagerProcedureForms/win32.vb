' Defines shared colors and brushes used to draw the grid columns. Palette holds fixed colors.
' Brushes2 holds SolidBrush instances created once per process and reused by every paint call.
' FormattedTextColumn and SelectionBoolColumn use its LightGrayBrush and DarkRedBrush for the
' current row.
Imports OBVEVO.Common
Imports System.Drawing
Imports OBVEVO.Common.Validation

Namespace ManagerProcedureForms

#Region " Styles "

    ''' <summary>
    ''' Набор цветов
    ''' </summary>
    Friend NotInheritable Class Palette
        Public Shared Black As System.Drawing.Color = System.Drawing.Color.Black
        Public Shared ErrorRed As System.Drawing.Color = System.Drawing.Color.FromArgb(212, 59, 64)
        Public Shared InfoBlue As System.Drawing.Color = System.Drawing.Color.FromArgb(25, 134, 190)
        Public Shared DarkGrayTone As System.Drawing.Color = System.Drawing.Color.DarkGray
        Public Shared White As System.Drawing.Color = System.Drawing.Color.White
        Public Shared LightGrayTone As System.Drawing.Color = System.Drawing.Color.LightGray
        Public Shared MidGray As System.Drawing.Color = System.Drawing.Color.FromArgb(153, 153, 153)
    End Class

#Region " Виртуальный грид "

    ''' <summary>
    ''' Коллекции кистей для виртуального грида
    ''' </summary>
    Friend NotInheritable Class Brushes2

#Region " Brushes "
        ''' <summary>
        ''' These brushes are shared by all grids, so no paint code may dispose them. A
        ''' SetCellFormat handler that hands one of them to FormattedTextColumn must leave the
        ''' matching Dispose flag False.
        ''' </summary>
        Friend Shared WhiteBrush As SolidBrush = New SolidBrush(Color.White)
        Friend Shared DarkRedBrush As SolidBrush = New SolidBrush(Color.DarkRed)
        Friend Shared LightGrayBrush As SolidBrush = New SolidBrush(Color.LightGray)
        Friend Shared RedBrush As SolidBrush = New SolidBrush(Color.Red)
        Friend Shared InfoBlueBrush As SolidBrush = New SolidBrush(Palette.InfoBlue)
        Friend Shared GrayBrush As SolidBrush = New SolidBrush(Color.Gray)
        Friend Shared DarkGreenBrush As SolidBrush = New SolidBrush(Color.DarkGreen)
        ''' <summary>
        ''' The color is read from ValidationContext only once, when the class is first used, so
        ''' later changes are not picked up.
        ''' </summary>
        Friend Shared BadValueBrush As SolidBrush = New SolidBrush(ValidationContext.GetBadValueColor())
#End Region

        ''' <summary>
        ''' Private so the class serves only as a holder for the shared brushes.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

#End Region

#End Region

End Namespace
