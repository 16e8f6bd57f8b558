' Turns a procedure list item into the debtor label shown for it. Placeholder rows show their
' DebtorName unchanged. Procedures for a physical person get a short personal name built from
' first, middle and last name. Other procedures get an organization short name. Any value that is
' not a ProcedureItem, Nothing included, gives an empty string, and converting back yields no
' value.
Imports System.Globalization
Imports System.Windows.Data
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace OBVEVO.UI
<ValueConversion(GetType(String), GetType(ProcedureItem))>
Class DebtorNameConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf (value) Is ProcedureItem Then
            Dim item As ProcedureItem = DirectCast(value, ProcedureItem)

            ' Placeholder rows are checked first, so ProcedureForPhysical is never asked about
            ' their ProcedureID.
            If IsServiceProcedureItem(value) Then
                Return item.DebtorName
            ElseIf DBCommon.ProcedureForPhysical(item.ProcedureID) Then
                Dim last_name As String = item.Lastname

                ' A missing last name becomes empty so that Trim and StartsWith cannot fail on
                ' Nothing.
                If (last_name Is Nothing) Then last_name = String.Empty
                last_name = last_name.Trim()

                ' The "ИП " prefix is removed before shortening and put back afterwards. For a
                ' last name "ИП X", only "X" goes to ShortName and the result is "ИП " plus that
                ' short name. Substring(3) drops exactly the three prefix characters.
                Dim hasIP As Boolean = last_name.StartsWith("ИП ")
                If hasIP Then last_name = last_name.Substring(3)

                Dim short_name As String = StringUtils.ShortName(item.Firstname, item.Middlename, last_name)
                If hasIP Then
                    Return String.Format("ИП {0}", short_name)
                Else
                    Return short_name
                End If

            ElseIf Not String.IsNullOrEmpty(item.ShortDebtorName) Then
                Return StringUtils.GetOrganizationShortName(item.ShortDebtorName)
            Else
                Return StringUtils.GetOrganizationShortName(item.DebtorName)
            End If
        End If

        Return String.Empty
    End Function

    Private Function IsServiceProcedureItem(value As Object) As Boolean
        Return (TypeOf value Is SelectProcedureItem) OrElse _
               (TypeOf value Is AllProceduresIsClosedItem) OrElse _
               (TypeOf value Is SearchEmptyProcedureItem)
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return System.Windows.DependencyProperty.UnsetValue
    End Function

End Class
End Namespace
