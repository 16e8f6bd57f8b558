Imports OBVEVO.Common.CS

Namespace BO

    Partial Public Class MailNumberMaskHelper

        ''' <summary>
        ''' Turns the letters' numbers just written into their numeric form (_mail_no) in place, as
        ''' the table overload reads them (leading digits), so the callers can find the new rows by
        ''' the grid's _mail_no column. Empty slots (recipients that failed) stay Nothing. The
        ''' numbers are read like the table overload reads them, whatever the procedure's mask
        ''' (mask_mail_out).
        ''' </summary>
        Public Sub DoConvertMailNumberToLong(ByVal mailNumbers As String(), ByVal mask As String)
            If mailNumbers Is Nothing Then Return
            For i As Integer = 0 To mailNumbers.Length - 1
                If mailNumbers(i) IsNot Nothing Then mailNumbers(i) = StringUtil.CastStrToLong(mailNumbers(i)).ToString()
            Next
        End Sub

    End Class

End Namespace
