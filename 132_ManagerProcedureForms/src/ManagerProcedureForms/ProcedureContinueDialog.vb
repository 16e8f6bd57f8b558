Imports OBVEVO.Common.Validation
Imports OBVEVO.Domain.Procedures

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Edits one entry of the procedure's extension history (ProcedureContinueInfo): the date the
    ''' procedure is extended to, the date of the court's ruling and the date of the conclusion.
    ''' The history forms open it for a new entry and for an existing one and send
    ''' CurrentProcedureContinueInfo back to their page as JSON after OK.
    ''' </summary>
    Public Class ProcedureContinueDialog
        Inherits Form

        Private ReadOnly _info As ProcedureContinueInfo
        Private ReadOnly txtProcedureContinueDate As New MaskedTextBox()
        Private ReadOnly txtCourtDocDate As New MaskedTextBox()
        Private ReadOnly txtResoluteDate As New MaskedTextBox()
        Private ReadOnly btnOk As New Button()
        Private ReadOnly tipValidation As New ToolTip()

        Public Sub New(info As ProcedureContinueInfo)
            _info = info
            Text = "Продление процедуры"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(420, 150)

            AddDateRow(0, "Дата продления процедуры", txtProcedureContinueDate, If(info.ProcedureContinueDate = Date.MinValue, CType(Nothing, Date?), info.ProcedureContinueDate))
            AddDateRow(1, "Дата определения суда о продлении", txtCourtDocDate, info.CourtDocDate)
            AddDateRow(2, "Дата заключения", txtResoluteDate, info.ResoluteDate)

            btnOk.Text = "ОК"
            btnOk.Location = New Point(224, 112)
            btnOk.Size = New Size(90, 26)
            AddHandler btnOk.Click, AddressOf OkClick
            Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(320, 112), .Size = New Size(90, 26)}
            Controls.Add(btnOk)
            Controls.Add(btnCancel)
            AcceptButton = btnOk
            CancelButton = btnCancel
        End Sub

        ''' <summary>The entry with the dates as entered; valid after OK.</summary>
        Public ReadOnly Property CurrentProcedureContinueInfo As ProcedureContinueInfo
            Get
                Return _info
            End Get
        End Property

        Private Sub AddDateRow(row As Integer, caption As String, box As MaskedTextBox, value As Date?)
            Dim top As Integer = 12 + row * 32
            Controls.Add(New Label() With {.Text = caption, .Location = New Point(10, top + 3), .Size = New Size(290, 20)})
            box.Mask = "00/00/0000"
            box.Location = New Point(310, top)
            box.Size = New Size(100, 20)
            If value.HasValue Then box.Text = OBVEVO.Common.Util.GetDate(value.Value, OBVEVO.Common.Util.DateFormat.Short)
            Controls.Add(box)
        End Sub

        ''' <summary>The extension date is required; the other two may stay empty.</summary>
        Private Sub OkClick(sender As Object, e As EventArgs)
            Dim validation As New ValidationContext(tipValidation)
            If Not ValidationContext.DateIsValid(txtProcedureContinueDate) Then validation.MarkError(txtProcedureContinueDate, "Укажите дату продления процедуры")
            validation.ValidateDate(txtCourtDocDate)
            validation.ValidateDate(txtResoluteDate)
            If Not validation.Validated Then Return

            _info.ProcedureContinueDate = ReadDate(txtProcedureContinueDate).Value
            _info.CourtDocDate = ReadDate(txtCourtDocDate)
            _info.ResoluteDate = ReadDate(txtResoluteDate)
            DialogResult = DialogResult.OK
        End Sub

        Private Shared Function ReadDate(box As MaskedTextBox) As Date?
            If Not ValidationContext.DateIsValid(box) Then Return Nothing
            Return OBVEVO.Common.Util.ParseDate(box.Text, OBVEVO.Common.Util.DateFormat.Short)
        End Function

    End Class

End Namespace
