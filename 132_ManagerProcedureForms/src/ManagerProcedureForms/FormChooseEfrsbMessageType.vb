Imports Interop.Elrolor.Controller
Imports Interop.Elrolor.Model

Namespace ManagerProcedureForms

    ''' <summary>A message type of the EFRSB menu: its one-character menu code and its name.</summary>
    Public Class Efrsb_message_type
        Public db_value As String
        Public Readable As String

        Public Overrides Function ToString() As String
            Return Readable
        End Function
    End Class

    ''' <summary>A court decision kind of the "a" (court act) message: its EFRSB id and its text.</summary>
    Public Class Efrsb_decision_type
        Public id As String
        Public text As String

        Public Overrides Function ToString() As String
            Return text
        End Function
    End Class

    ''' <summary>
    ''' What the chooser offers for the current procedure: the codes the menu dispatches itself
    ''' (implemented), the codes that fit the stage (actual), and the same two lists of decision ids
    ''' for code "a".
    ''' </summary>
    Public Class Choose_Efrsb_message_type_settings
        Public ShowOnlyActual As Boolean
        Public CurrentProcedureName As String
        Public implemented As String() = {}
        Public actual As String() = {}
        Public implemented_decision_type As String() = {}
        Public actual_decision_type As String() = {}
    End Class

    ''' <summary>
    ''' Lets the user pick the EFRSB message to prepare. By default it lists the message types that fit
    ''' the procedure's stage; "as on EFRSB" lists every type the settings know. Code "a" also needs the
    ''' court decision kind. OK is allowed once the choice is complete.
    ''' </summary>
    Public Class FormChooseEfrsbMessageType
        Inherits Form

        Private Const CourtActCode As String = "a"

        Public Event EfrsbTypeChoosed As gartaro.datamart.EfrsbTypeChoosedEventHandler

        Public Settings As New Choose_Efrsb_message_type_settings
        Public Choosed_Efrsb_message_type As Efrsb_message_type
        Public Choosed_Efrsb_decision_type As Efrsb_decision_type

        Private ReadOnly lstTypes As New ListBox With {.Location = New Point(12, 12), .Size = New Size(460, 260), .IntegralHeight = False}
        Private ReadOnly lblDecision As New Label With {.Text = "Вид судебного акта", .Location = New Point(12, 280), .AutoSize = True}
        Private ReadOnly cmbDecision As New ComboBox With {.Location = New Point(12, 298), .Size = New Size(460, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly cbAsOnEfrsb As New CheckBox With {.Text = "Все типы сообщений, как на ЕФРСБ", .Location = New Point(12, 330), .AutoSize = True}
        Private ReadOnly btnOk As New Button With {.Text = "OK", .Location = New Point(316, 360), .DialogResult = DialogResult.OK, .Enabled = False}
        Private ReadOnly btnCancel As New Button With {.Text = "Отмена", .Location = New Point(397, 360), .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "Выбор типа сообщения ЕФРСБ"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(484, 395)
            AcceptButton = btnOk
            CancelButton = btnCancel
            Controls.AddRange(New Control() {lstTypes, lblDecision, cmbDecision, cbAsOnEfrsb, btnOk, btnCancel})
            AddHandler lstTypes.SelectedIndexChanged, AddressOf OnTypeChanged
            AddHandler cmbDecision.SelectedIndexChanged, Sub() UpdateOk()
            AddHandler cbAsOnEfrsb.CheckedChanged, AddressOf OnAsOnEfrsbChanged
            AddHandler btnOk.Click, AddressOf OnOk
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            cbAsOnEfrsb.Checked = Not Settings.ShowOnlyActual
            FillTypes()
        End Sub

        ''' <summary>The stage's codes, or with "as on EFRSB" every code of both lists, in list order.</summary>
        Private Function Codes(actual As String(), implemented As String()) As IEnumerable(Of String)
            Return If(cbAsOnEfrsb.Checked, actual.Concat(implemented), actual).Distinct(StringComparer.Ordinal)
        End Function

        Private Sub FillTypes()
            lstTypes.BeginUpdate()
            lstTypes.Items.Clear()
            For Each code In Codes(Settings.actual, Settings.implemented)
                Dim name = ControllerEFRSB.GetMessageTypeFromForm(code).GetMessageName()
                If Not String.IsNullOrEmpty(name) Then lstTypes.Items.Add(New Efrsb_message_type With {.db_value = code, .Readable = name})
            Next
            lstTypes.EndUpdate()
            OnTypeChanged(lstTypes, EventArgs.Empty)
        End Sub

        Private Sub OnTypeChanged(sender As Object, e As EventArgs)
            Dim chosen = TryCast(lstTypes.SelectedItem, Efrsb_message_type)
            Dim needsDecision = chosen IsNot Nothing AndAlso chosen.db_value = CourtActCode
            cmbDecision.Items.Clear()
            If needsDecision Then
                For Each id In Codes(Settings.actual_decision_type, Settings.implemented_decision_type)
                    cmbDecision.Items.Add(New Efrsb_decision_type With {.id = id, .text = DecisionText(id)})
                Next
            End If
            lblDecision.Enabled = needsDecision
            cmbDecision.Enabled = needsDecision
            UpdateOk()
        End Sub

        ''' <summary>The decision's EFRSB wording; an id the decree list doesn't name shows as itself.</summary>
        Private Shared Function DecisionText(id As String) As String
            Dim number As Integer
            If Integer.TryParse(id, number) AndAlso [Enum].IsDefined(GetType(ArbitralDecreeType), number) Then
                Dim name = CType(number, ArbitralDecreeType).GetArbitralDecreeName()
                If Not String.IsNullOrEmpty(name) Then Return name
            End If
            Return id
        End Function

        Private Sub UpdateOk()
            btnOk.Enabled = lstTypes.SelectedItem IsNot Nothing AndAlso (Not cmbDecision.Enabled OrElse cmbDecision.SelectedItem IsNot Nothing)
        End Sub

        Private Sub OnAsOnEfrsbChanged(sender As Object, e As EventArgs)
            If Not IsHandleCreated Then Return
            RaiseEvent EfrsbTypeChoosed(cbAsOnEfrsb.Checked)
            FillTypes()
        End Sub

        Private Sub OnOk(sender As Object, e As EventArgs)
            Choosed_Efrsb_message_type = CType(lstTypes.SelectedItem, Efrsb_message_type)
            Choosed_Efrsb_decision_type = If(cmbDecision.Enabled, CType(cmbDecision.SelectedItem, Efrsb_decision_type), Nothing)
        End Sub

    End Class

    Partial Public Class MainController

        ''' <summary>Counts the use of "as on EFRSB" in the message chooser.</summary>
        Private Sub Handle_EfrsbTypeChoosed(asOnEfrsbChecked As Boolean)
            If asOnEfrsbChecked Then DoSendStatisticToDatamart(Global.Interop.Datamart.DMStatisticSections.EfrsbMessageTypeFormMessageAsOnEfrsbMenuItemClicked, Nothing)
        End Sub

    End Class

End Namespace
