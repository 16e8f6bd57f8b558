' Maps a bound item to a Visibility. Only the SelectProcedureItem placeholder gives Visible. Any
' other value, Nothing included, gives Collapsed. Converting back yields Nothing.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace OBVEVO.UI
<ValueConversion(GetType(Object), GetType(Boolean))>
Public Class PanelEmptyConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return IIf(TypeOf value Is SelectProcedureItem, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
End Namespace
