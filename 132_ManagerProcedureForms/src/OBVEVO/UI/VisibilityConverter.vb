' Three WPF binding converters: two turn a Boolean into a Visibility and back, one direct and one
' inverted, and the third reports whether a value is Nothing or has empty text. Each is a
' stateless IValueConverter used from bindings. Each method checks for Nothing before it casts.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace OBVEVO.UI
<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class VisibilityConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' An unset bound value counts as False, so the element is hidden.
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If

        ' CBool also accepts convertible values such as 1 or "True" and throws
        ' InvalidCastException for anything else. Collapsed, unlike Hidden, also removes the
        ' element from layout.
        Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        If value Is Nothing Then
            Return False
        Else
            ' Only Visible maps back to True, while Hidden and Collapsed both give False.
            Return (CType(value, Visibility) = Visibility.Visible)
        End If
    End Function

End Class

<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class InverseVisibilityConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' Nothing is not inverted here: the element is Collapsed, just as with the direct
        ' converter.
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If

        ' The mapping is inverted, so True hides the element and False shows it.
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        If value Is Nothing Then
            Return False
        Else
            ' Hidden and Collapsed both map back to True.
            Return (CType(value, Visibility) <> Visibility.Visible)
        End If
    End Function

End Class

Public Class StringIsNullConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        If value Is Nothing Then
            Return True
        End If

        ' The test runs on ToString, so any non-string value counts as empty only if its text is
        ' empty. Whitespace-only text gives False.
        Return String.IsNullOrEmpty(value.ToString())
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' UnsetValue tells the binding engine that no value is produced, so a two-way binding
        ' leaves its source unchanged.
        Return DependencyProperty.UnsetValue

    End Function
End Class
End Namespace
