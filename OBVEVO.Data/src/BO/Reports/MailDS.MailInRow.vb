Partial Public Class MailDS

    Partial Public Class MailInRow

        Friend Const MailNoColumnName As String = "_mail_no"

        ''' <summary>The numeric form of mail_number; the column exists once MailNumberMaskHelper has filled it.</summary>
        Public Property _mail_no As Long
            Get
                Return CLng(Me(MailNoColumnName))
            End Get
            Set(ByVal value As Long)
                If Not Table.Columns.Contains(MailNoColumnName) Then Table.Columns.Add(MailNoColumnName, GetType(Long))
                Me(MailNoColumnName) = value
            End Set
        End Property

        Public Function Is_mail_noNull() As Boolean
            Return Not Table.Columns.Contains(MailNoColumnName) OrElse IsNull(MailNoColumnName)
        End Function

    End Class

End Class
