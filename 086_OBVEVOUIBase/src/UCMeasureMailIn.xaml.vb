''' <summary>
''' Holds the identifier and info text of one incoming mail item, copied from a MeasureMailReply by
''' Init, and raises a shared event when a hyperlink in the control is clicked. Because the event is
''' Shared, every handler receives clicks from every instance of the control.
''' </summary>
Public Class UCMeasureMailIn

    Public Sub Init(ByVal mailIn As OBVEVO.Domain.Procedures.MeasureMailReply)

        Me.MailInId = mailIn.IDВходящего
        Me.MailInInfo = mailIn.ДанныеОВходящем
    End Sub

#Region "Members"

    Public Shared Event OpenMailInPropsEvent(ByVal mailInID As System.Guid)

    Private _mailInInfo As String

    Private _mailInID As Guid?

#End Region

#Region "Properties"

    Public Property MailInInfo As String

        Get
            Return _mailInInfo
        End Get
        Set(ByVal value As String)
            _mailInInfo = value
        End Set
    End Property

    Public Property MailInId As Guid?
        Get
            Return _mailInID
        End Get
        Set(ByVal value As Guid?)
            _mailInID = value
        End Set
    End Property

#End Region

#Region "Hyperlink click"

    Private Sub Hyperlink_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The hyperlink's Tag is expected to hold a boxed Guid, and the cast throws otherwise; the
        ' event carries that Tag value, not MailInId.
        RaiseEvent OpenMailInPropsEvent(CType(CType(sender, System.Windows.Documents.Hyperlink).Tag, Guid))
    End Sub

#End Region

End Class
