' Keeps the name-declension link in step with the physical person's name fields, saves the debtor
' when certain controls change, and opens the spouse packet-request dialog. UpdateDeclension loads
' a declension only while the link has no DeclensionId. It takes either the declension stored on
' the debtor row or one computed from the typed name and gender. Once an id is set, later calls
' only copy the nominative name parts. ShowSpouseDialog validates the form and saves only if
' validation passed. It then shows the dialog and reloads the second debtor, and it closes the
' form afterwards if validation failed. BuilderIconButton is a plain button with the builder icon
' painted over its face.
Imports OBVEVO.BL
Imports OBVEVO.Common.DatesHelper
Imports OBVEVO.Data
Imports OBVEVO.DataSources
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Data.DBCommon
Imports System.Math
Imports OBVEVO.Data.Help
Imports Interop.Instruction
Imports OBVEVO.ReportPreviewPersonal
Imports OBVEVO.Domain.Papers
Imports GALRIRIX.DocumentGenerator.Interop.Data
Imports Interop.Datamart
Imports Interop.Mimelio
Imports OBVEVO.Domain.BankruptcyManager
Imports OBVEVO.UIBase
Imports OBVEVO.Data.DBAnalytic
Imports OBVEVO.Domain.Staff
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Debtor.Dependent
Imports OBVEVO.Forms
Imports GARTARO.Common
Imports GARTARO.Common.Extensions
Imports OBVEVO.Domain.Loans.Types
Imports OBVEVO.Domain.Documents.Actions
Imports OBVEVO.Domain.Requests.DocumentRequests
Imports GARTARO.Domain.Loans
Imports GARTARO.Domain
Imports GARTARO.Common.Security
Imports GALRIRIX.PCS.ServerLicense.Client
Imports AMA.Interop.MimelioSilence
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports GARTARO.MassReport.Core
Imports AMA.PrintEnvelope
Imports PrintEnvelope.Data
Imports PrintEnvelope.Forms
Imports OBVEVO.Reports
Imports GARTARO.Domain.Docs
Imports GARTARO.ReportPreviewPersonal
Imports GARTARO.MonitoringProcedures.Seed.RSR
Imports GALRIRIX.DocumentGenerator.Interop.Document
Imports GALRIRIX.DocumentGenerator.Interop.Document.GenerateFile
Imports GALRIRIX.DocumentGenerator.Interop.Image
Imports AMA.Support
Imports AMA.Interop
Imports GARTARO.Debtor.Seed.Model
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.NameDeclension.Core

Namespace CreditorClaims
Partial Public Class DebtorForm
    Inherits System.Windows.Forms.Form

    #Region " Windows Form Designer generated code "

    Friend WithEvents tbPhysicalFirstName As System.Windows.Forms.TextBox
    Friend WithEvents tbPhysicalMiddlename As System.Windows.Forms.TextBox
    Friend WithEvents tbPhysicalLastName As System.Windows.Forms.TextBox
    Friend WithEvents rbPhysicalWoman As System.Windows.Forms.RadioButton

#End Region
    ''' <summary>
    ''' Runs whenever any of the five previous-name controls reports a change.
    ''' </summary>
    Private Sub UpdateDeclension() Handles ctlPreviousFIO5.FIOChanged, ctlPreviousFIO4.FIOChanged, ctlPreviousFIO3.FIOChanged, ctlPreviousFIO2.FIOChanged, ctlPreviousFIO1.FIOChanged
        ' The gender flag is refreshed on every call, even when the declension is already loaded
        ' and only the nominative is updated below.
        lnkNameDeclension.IsWomen = rbPhysicalWoman.Checked
        If lnkNameDeclension.DeclensionId = Guid.Empty Then
            ' The decliner is built against the shared database connection only on this branch, so
            ' it is created once per lookup and never kept.
            Dim _declinerDAO = GARTARO.NameDeclension.Data.DeclensionDAOFactory.CreateForPerson(OBVEVO.Data.DB.g_Connection)
            Dim _decliner = GARTARO.NameDeclension.Core.DeclinerFactory.CreateForPersonWithDb(_declinerDAO)

            ' When the row already stores a declension, it is reused and its id is copied to the
            ' link. Its nominative is then overwritten with the current text boxes, so what the
            ' user typed wins over the stored nominative.
            If DebtorRow.Isdeclension_idNull() = False Then
                lnkNameDeclension.DeclensionId = DebtorRow.declension_id
                lnkNameDeclension.DeclensionInfo = _decliner.GetDeclensionById(DebtorRow.declension_id)
                lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbPhysicalLastName.Text
                lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbPhysicalFirstName.Text
                lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbPhysicalMiddlename.Text
            Else
                ' With no stored id, the forms are computed from the three name boxes and the
                ' gender radio button.
                lnkNameDeclension.DeclensionInfo = _decliner.GetDeclensionByName(tbPhysicalLastName.Text, tbPhysicalFirstName.Text, tbPhysicalMiddlename.Text, rbPhysicalWoman.Checked)
            End If
        Else
            ' The link already has an id, so only the nominative parts follow the text boxes and
            ' the other loaded forms stay as they were.
            lnkNameDeclension.DeclensionInfo.Nominative.Lastname = tbPhysicalLastName.Text
            lnkNameDeclension.DeclensionInfo.Nominative.Firstname = tbPhysicalFirstName.Text
            lnkNameDeclension.DeclensionInfo.Nominative.Middlename = tbPhysicalMiddlename.Text
        End If
    End Sub

    ''' <summary>
    ''' Toggling rbIsEmployable in either direction saves the debtor at once.
    ''' </summary>
    Private Sub ReloadView() Handles rbIsEmployable.CheckedChanged
        SaveDebtor()
    End Sub

    Private Sub ShowSpouseDialog(sender As Object, e As EventArgs) Handles btnOldPacketRequest.Click
        ' The validation result is kept because it decides both whether to save before the dialog
        ' and whether to close after it.
        Dim result = ValidateForm()

        If result Then
            SaveDebtor(Me, Nothing)
        End If

        ' A usage statistic for this section is sent through the main controller before the dialog
        ' opens.
        CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ANKETA_PACEGE, Nothing)
        ' The dialog gets both debtor ids, the case and the manager procedure, with
        ' PartyKind.Spouse as the party.
        Dim frm = New PacketRequestForm(_debtorId2, _caseId, _debtorId, _managerProcedureId, PartyKind.Spouse, Nothing)
        frm.ShowDialog(Me)
        ' Reloads the second debtor after the dialog closes so the form shows whatever the dialog
        ' changed.
        LoadDebtor2()
        If Not result Then Me.Close()
    End Sub

    ''' <summary>
    ''' Every text change in cmbRegion saves, so typing a region saves once per keystroke.
    ''' </summary>
    Private Sub OnSaveRequested() Handles cmbRegion.TextChanged
        SaveDebtor(Nothing, Nothing)
    End Sub
End Class

''' <summary>
''' Nothing is set up in the constructor; the only added behaviour is the icon painted in OnPaint.
''' </summary>
Public Class BuilderIconButton
    Inherits Button
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Draws the icon over the base button face, centred by integer division: a 24 x 24 client area with a
    ''' 16 x 16 icon puts it at 4, 4.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim img As Image = OBVEVO.UIBase.IconList.GetImage("builder.png")

        e.Graphics.DrawImage(img, (Me.ClientRectangle.Width - img.Width) \ 2, (Me.ClientRectangle.Height - img.Height) \ 2)
    End Sub
End Class


End Namespace
