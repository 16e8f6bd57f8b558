' Holds the border, background, hover and text colours and the border width that section headers
' paint with, set once in the constructor and shared through Instance.
Namespace CreditorClaims
Public Class Theme

#Region " Declarations "

    Public BorderColor As Drawing.Color
    Public BorderWidth As Integer

    Public SurfaceColor As Drawing.Color
    Public HoverFillColor As Drawing.Color

    Public TextColor As Drawing.Color
    Public InactiveTextColor As Drawing.Color

#End Region ' Declarations

#Region " Ctor "

    Public Sub New()

        BorderColor = Drawing.Color.FromArgb(211, 211, 211)

        BorderWidth = 1

        SurfaceColor = Drawing.Color.FromArgb(243, 242, 240)
        HoverFillColor = Drawing.Color.White

        TextColor = Drawing.Color.Black
        InactiveTextColor = Drawing.Color.FromArgb(102, 102, 102)

    End Sub

#End Region ' Ctor

#Region " Shared data "

    Private Shared _Instance As New Theme

    ''' <summary>
    ''' _Instance is created when the class initializes, and all callers share this one object, so
    ''' changing a field affects every header that reads it.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As Theme
        Get
            If (_Instance Is Nothing) Then
                _Instance = New Theme()
            End If
            Return _Instance
        End Get
    End Property

#End Region ' Shared data

End Class
End Namespace
