' Turns a procedure list entry into the debtor name shown in the UI. Placeholder entries show
' their DebtorName unchanged. For a procedure that DBCommon.ProcedureForPhysical reports as a
' physical person, the name is shortened from the first, middle and last names. Any other
' procedure shows an organization short name, taken from ShortDebtorName if set and otherwise from
' DebtorName. A value that is not a ProcedureItem gives an empty string, and converting back is
' not supported.
Imports System.Windows
Imports System.Windows.Data
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UI

Namespace OBVEVO.UI
<ValueConversion(GetType(String), GetType(ProcedureItem))>
Friend Class DebtorNameConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is ProcedureItem Then
            Dim procItem = CType(value, ProcedureItem)
            ' Placeholder items are checked first, so they never reach the ProcedureID lookup
            ' below.
            If IsServiceProcedureItem(value) Then
                Return procItem.DebtorName
            Else
                If DBCommon.ProcedureForPhysical(procItem.ProcedureID) Then
                    Dim lastname = procItem.Lastname
                    ' A missing last name becomes empty, so Trim and StartsWith cannot fail on
                    ' Nothing.
                    If lastname Is Nothing Then lastname = String.Empty
                    lastname = lastname.Trim()
                    Dim isIPDebtor = lastname.StartsWith("ИП ")
                    If (isIPDebtor) Then
                        lastname = lastname.Substring(3)
                    End If

                    'удаляем ИП. Оно должно добавляться всегда один раз

                    Dim debtorName = StringUtils.ShortName(procItem.Firstname, procItem.Middlename, lastname)
                    If isIPDebtor Then
                        Return String.Format("ИП {0}", debtorName)
                    Else
                        Return debtorName
                    End If

                End If
                ' An empty or missing ShortDebtorName falls back to the full DebtorName.
                If (String.IsNullOrEmpty(procItem.ShortDebtorName) = False) Then
                    Return StringUtils.GetOrganizationShortName(procItem.ShortDebtorName)
                Else
                    Return StringUtils.GetOrganizationShortName(procItem.DebtorName)
                End If
            End If


        Else
            Return String.Empty
        End If

    End Function

    Private Function IsServiceProcedureItem(value As Object) As Boolean
        Return TypeOf value Is SelectProcedureItem OrElse TypeOf value Is AllProceduresIsClosedItem OrElse TypeOf value Is SearchEmptyProcedureItem
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' UnsetValue tells the binding engine that no value was produced.
        Return DependencyProperty.UnsetValue
    End Function

End Class
End Namespace
