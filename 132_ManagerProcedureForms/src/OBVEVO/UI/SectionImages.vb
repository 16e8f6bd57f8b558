' Provides the three control templates for a section (inactive, active and hover), looked up by
' key in the shared Images.xaml resource dictionary. The keys are built from the data-table name
' passed to the constructor.
Imports System.Windows.Controls

Namespace OBVEVO.UI
''' <summary>
''' Обертка для картинок секций
''' </summary>
Public Class SectionImages
    Private ReadOnly _res_name_no_active As String
    Private ReadOnly _res_name_active As String
    Private ReadOnly _res_name_hover As String

    Private _imgNoActive As ControlTemplate
    Private _imgActive As ControlTemplate
    Private _imgHover As ControlTemplate
    Public ReadOnly Property ImgNoActive As ControlTemplate
        Get
            Return Me.GetImg(_res_name_no_active, _imgNoActive)
        End Get
    End Property

    Public ReadOnly Property ImgActive As ControlTemplate
        Get
            Return Me.GetImg(_res_name_active, _imgActive)
        End Get
    End Property

    Public ReadOnly Property ImgHover As ControlTemplate
        Get
            Return Me.GetImg(_res_name_hover, _imgHover)
        End Get
    End Property

    ''' <summary>
    ''' Loads the dictionary and looks up res_name only when the passed template is Nothing and the
    ''' name is not empty. Otherwise it returns the passed template unchanged.
    ''' </summary>
    Private Function GetImg(res_name As String, img As ControlTemplate) As ControlTemplate
        If img Is Nothing AndAlso Not String.IsNullOrEmpty(res_name) Then
            img = DirectCast(DirectCast(System.Windows.Application.LoadComponent(New System.Uri("/common/design-wpf/Images.xaml", UriKind.Relative)), System.Windows.ResourceDictionary)(res_name), ControlTemplate)
        End If
        Return img
    End Function

    Public Sub New(ByVal MPLDataTable As String)
        ' For "Debtors" the keys are Img_Debtors, Img_DebtorsActive and Img_DebtorsHover.
        _res_name_no_active = String.Format("Img_{0}", MPLDataTable)
        _res_name_active = String.Format("Img_{0}Active", MPLDataTable)
        _res_name_hover = String.Format("Img_{0}Hover", MPLDataTable)
    End Sub

End Class
End Namespace
