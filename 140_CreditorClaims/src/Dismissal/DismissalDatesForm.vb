' Collects a notification date and an order date in masked text boxes, and keeps OK enabled only
' while ValidateForm passes, rechecking it on each text change. On OK, the parsed dates go into
' the public fields for the caller to read.
Imports OBVEVO.Analytics
Imports OBVEVO.Common.Validation

Namespace Dismissal
Public Class DismissalDatesForm
    Public NotificationDate As Date
    Public OrderDate As Date
    Public Sub New()
        InitializeComponent()

        ' Проверяем правильность заполнения узловых контролов
        btnOk.Enabled = ValidateForm()

        GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub
    Private Function ValidateForm() As Boolean
        Dim cvContext As New ValidationContext(Me.tipValidation)
        ' Only the order date is required, but both boxes get the date check.
        cvContext.ValidateRequired(Me.mtbOrderDate)
        cvContext.ValidateDate(Me.mtbNotificationDate, False)
        cvContext.ValidateDate(Me.mtbOrderDate, False)

        Return cvContext.Validated
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' TryParse's result is ignored, so unparseable text leaves the field at Date.MinValue.
        System.DateTime.TryParse(mtbNotificationDate.Text, NotificationDate)
        System.DateTime.TryParse(mtbOrderDate.Text, OrderDate)
    End Sub
    Private Sub mtb_01_DcDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbNotificationDate.TextChanged
        ' Перепроверяем узловые контролы и устанавливаем кнопку "Ок" в соответствующее состояние
        btnOk.Enabled = ValidateForm()
    End Sub

    Private Sub mtb_02_OrderDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbOrderDate.TextChanged
        ' Перепроверяем узловые контролы и устанавливаем кнопку "Ок" в соответствующее состояние
        btnOk.Enabled = ValidateForm()
    End Sub
    Private Sub mtb_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mtbNotificationDate.Click, mtbOrderDate.Click, _
                                                                                mtbNotificationDate.Enter, mtbOrderDate.Enter
        Dim cell As MaskedTextBox = TryCast(sender, MaskedTextBox)
        If Not cell Is Nothing Then
            If cell.Text = "  .  ." Then
                ' BeginInvoke delays the selection until the click or focus handling finishes, so
                ' that handling does not move the caret off position zero.
                BeginInvoke(New MethodInvoker(Sub() cell.Select(0, 0)))
            End If
        End If
    End Sub
End Class
End Namespace
