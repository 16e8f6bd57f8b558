Imports OBVEVO.Common.CS

Namespace BO

    ''' <summary>
    ''' The numeric form of the letters' numbers (_mail_no), by which the mail lists order the
    ''' letters: the leading digits of mail_number, as the other mail lists read it
    ''' (StringUtil.CastStrToLong).
    ''' </summary>
    Public Class MailNumberMaskHelper

        ''' <summary>Fills _mail_no of every letter of the procedure's table (MailIn or MailOut rows) that has a number.</summary>
        Public Sub DoConvertMailNumberToLong(ByVal letters As DataTable, ByVal manProcId As Guid)
            If Not letters.Columns.Contains(MailDS.MailInRow.MailNoColumnName) Then letters.Columns.Add(MailDS.MailInRow.MailNoColumnName, GetType(Long))
            For Each letter As DataRow In letters.Rows
                If letter.RowState <> DataRowState.Deleted AndAlso Not letter.IsNull("mail_number") Then
                    letter(MailDS.MailInRow.MailNoColumnName) = StringUtil.CastStrToLong(CStr(letter("mail_number")))
                End If
            Next
        End Sub

    End Class

End Namespace
